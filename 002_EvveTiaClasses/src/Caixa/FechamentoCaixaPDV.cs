/*
 * Builds cash-closing totals and payment listings for point-of-sale sales, and edits single
 * payments. It works on two table sets side by side: fiscal sales (cupomfiscal, cupomformapagto)
 * with plain columns, and log sales (LogCaixa, LogCaixaSoldaren), whose Col columns hold
 * passphrase-encrypted text that the SQL decrypts and casts. FechamentoOperador first removes
 * duplicates through LimparDuplicidades, then stores the period's terminal and sale keys in
 * FECHAMENTOCAIXATEMP under 'W_FechaCaixa'. GetTotalDesconto and DetalhaFormaPagto select sales
 * through those keys, so they need a prior FechamentoOperador call with the same store, operator
 * and start date. The payment edit methods keep DETNEW..ContasAReceber installments in step for
 * forms whose description contains CARTAO or CHEQU.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text.RegularExpressions;

namespace EvveTia.Classes.Caixa {
    /// <summary>
    /// Holds only static members, so there is no per-instance state. The shared state is the static
    /// db helper and the rows each call leaves in the CAIXA tables, above all the
    /// FECHAMENTOCAIXATEMP keys that later report calls read.
    /// </summary>
    public class FechamentoCaixaPDV {

        private const string cChaveSenha = "CHAVE_SENHA_PLACEHOLDER";

        /// <summary>
        /// One DbHelper shared by every static report method. DeletaFPagamento, IncluirFPagamento
        /// and AlterarFPagamento each declare a local DataBaseHelper also named db, which hides
        /// this field inside their bodies.
        /// </summary>
        private static DbHelper db = new DbHelper();

        /// <summary>
        /// Checks that lista is one or more single-quoted SQL literals separated by commas, with
        /// whitespace allowed around them and any quote inside a literal written twice. It returns
        /// the text unchanged so it can be pasted into a NOT IN list. For example "'3;12.50',
        /// '1;20.00'" and "'it''s'" pass. "3;12.50" (no quotes), "'a'b'" (a lone inner quote) and
        /// an empty string fail with ArgumentException.
        /// </summary>
        internal static string ListaLiterais(string lista) {
            // The inner pattern (?:[^']|'')* lets a literal hold any character except a lone
            // quote. After a closing quote, the only text allowed is whitespace, a comma and
            // another literal, repeated any number of times.
            if (!Regex.IsMatch(lista, @"^\s*'(?:[^']|'')*'(?:\s*,\s*'(?:[^']|'')*')*\s*$")) {
                // The second argument is the parameter name the exception reports; it names the
                // Excessoes argument that DetalhaFormaPagtoCupom passes here.
                throw new ArgumentException("Lista de exceções inválida.", "Excessoes");
            }
            return lista;
        }

        /// <summary>
        /// Maps each remaining row of reader to a CamposFechamentoCaixa by column position: 0
        /// Codigo, 1 Descricao, 2 Total, 3 Cupons, 4 Valor. That order is the select list of the
        /// FechamentoOperador query (Codigo, Formapagto, Total, Cupons, Valor), so reordering that
        /// list changes which field receives which value. The reader is read to its end but is not
        /// closed or disposed here; the caller still owns it. A reader with no rows gives an empty
        /// list.
        /// </summary>
        public static List<CamposFechamentoCaixa> RetonalListaFechaCaixa(IDataReader reader) {
            var list = new List<CamposFechamentoCaixa>();
            while (reader.Read()) {
                // GetValue returns DBNull.Value for a SQL NULL, and that value reaches the ToInt32
                // and ToDecimal conversions as it is.
                list.Add(new CamposFechamentoCaixa() {
                    Codigo = reader.GetValue(0).ToInt32(),
                    Descricao = reader.GetValue(1).ToString(),
                    Total = reader.GetValue(2).ToDecimal(),
                    Cupons = reader.GetValue(3).ToInt32(),
                    Valor = reader.GetValue(4).ToDecimal(),
                });
            }
            return list;
        }
        /// <summary>
        /// Lists sales whose payment sum differs from their item sum, for fiscal and log sales of
        /// one store between two dates. Each branch groups items per terminal and sale, sums
        /// payments the same way, left-joins the two, and keeps a row when coalesce(valor,-1)
        /// differs from the total and is not 0. Items of 50.00 with payments of 49.99 are listed.
        /// Items of 50.00 with no payments give -1 and are listed. Payments summing to 0.00 are
        /// never listed. Result columns take the fiscal branch's names: nroecf_cf, NroCupom_cf,
        /// total, Valor.
        /// </summary>
        public static DataTable VerifVendaValErrado(int Loja, DateTime dataInicial, DateTime dataFinal)
        {
            
            // The twelve arguments repeat Loja, dataInicial and dataFinal four times, because each
            // subquery has its own placeholders. The dates are written as DateTime.ToString() text
            // in the current culture. Only fiscal items with Status_Cf F or N count, while the log
            // branch sums every LogCaixa row in the range. The values summed there are Col4_Lc and
            // Col2_Lcf, decrypted and cast to numeric(18,2).
            var sql = string.Format(@"select cupons.*,pagto.Valor
                         from (
	                            select nroecf_cf,
		                                NroCupom_cf,
			                            SUM(PrecoTotal_Cf) as total 
	                            from CAIXA..cupomfiscal
	                            where CodEmpresa_cf = {0} 
	                            AND datahora_cf between '{1}' and '{2}'
                                and Status_Cf IN('F','N')
                                group by nroecf_cf,NroCupom_cf
                        )as cupons
                        left join ( 
                                    select nroecf_cfp,NroCupom_cfp,SUM(Valor_Cfp) as valor from CAIXA..cupomformapagto
                                    where CodEmpresa_cfp = {3} 
			                        AND datahora_cfp between '{4}' and '{5}'
                                    group by nroecf_cfp,NroCupom_cfp 
                        ) as pagto on NroEcf_cfp = NroECF_cf and NroCupom_cf = NroCupom_Cfp 
                        where coalesce(valor,-1) <> total and coalesce(Valor,-1) <> 0
                        UNION ALL 
                        select cupons.*,pagto.Valor 
                        from (
                                select NroTerminal_Lc,Numero_Lc,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))) as total from CAIXA..LogCaixa 
                                where CodEmpresa_Lc = {6} 
	                            AND datahora_Lc between '{7}' and '{8}'
                                group by NroTerminal_Lc,Numero_Lc 
                        )as cupons  
                        left join ( 
                                    select NroTerminal_Lcf,Numero_Lcf,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2))) as valor from CAIXA..LogCaixaSoldaren
                                    where CodEmpresa_Lcf = {9} 
		                            AND datahora_Lcf between '{10}' and '{11}'
                                    group by NroTerminal_Lcf,Numero_Lcf
                        ) as pagto on NroTerminal_Lcf = NroTerminal_Lc and Numero_Lc = Numero_Lcf 
                        where coalesce(valor,-1) <> total and coalesce(Valor,-1) <> 0 ",Loja, dataInicial, dataFinal,  Loja, dataInicial, dataFinal,Loja, dataInicial, dataFinal,Loja, dataInicial, dataFinal);
            // The passphrase goes into the SQL by text replacement, not as a command parameter.
            // Every occurrence of @senhaSoldaren in the string is replaced, including those inside
            // DECRYPTBYPASSPHRASE.
            return db.GetDataTable(DbHelper.CriarComando(sql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), false);
        }


        /// <summary>
        /// Removes duplicate rows in the store's fiscal and log tables for a period, so totals
        /// built afterwards do not count a row twice. Both duplicate lists are read first. The
        /// fiscal tables are then rebuilt for the whole period, and after that only the log sales
        /// found in the lists are rebuilt, one by one. Each rebuild copies DISTINCT rows into a
        /// table variable, deletes the originals and inserts the copies back. Log columns are
        /// decrypted before DISTINCT and encrypted again on insert: ENCRYPTBYPASSPHRASE gives
        /// different bytes for the same text, so equal values would not compare as duplicates.
        /// </summary>
        public static void LimparDuplicidades(int Loja, int operador, DateTime dataInicial, DateTime dataFinal)
        {
            // Finds log sales with a repeated sequence. The inner query counts LogCaixa rows per
            // store, terminal, sale and Seq_lc; the outer query keeps counts above 1 and returns
            // each distinct store and sale number. Rows with a null Seq_lc never count. Example:
            // sale 120 with two rows of Seq_lc 3 returns (Loja, 120) once, however many repeats it
            // has. The terminal is dropped, so the later rebuild covers that sale number on every
            // terminal of the store.
            var readerFechaCaixa = db.GetDataReader(DbHelper.CriarComando(String.Format(@"select distinct CodEmpresa_Lc,Numero_Lc  
                                                                 from(
                                                                 select distinct codempresa_lc,
                                                                        NroTerminal_Lc,
                                                                        Numero_Lc,
                                                                        Seq_lc,
                                                                        COUNT(*) as qt
                                                                 from CAIXA..LogCaixa
                                                                 where CodEmpresa_lc = {0}
                                                                 AND DataHora_Lc between '{1}' and '{2}'
                                                                 and Seq_lc is not null
                                                                 group by codempresa_lc, NroTerminal_Lc, Numero_Lc, Seq_lc
                                                                 ) as res
                                                                 where qt > 1" , Loja, dataInicial, dataFinal ), 120, CommandType.Text), false);
            // Finds log payments repeated with the same store, terminal, timestamp, sale,
            // decrypted payment code (Col1) and decrypted value (Col2). Each row is one such group
            // and carries store, terminal, timestamp, sale number and count at positions 0 to 4;
            // the loop below reads the sale number at position 3. A sale with two repeated groups
            // appears twice. Its second rebuild finds no duplicates left and writes back the same
            // values.
            var readerFechaCaixaSoldaren = db.GetDataReader(DbHelper.CriarComando(String.Format(@"select * 
                                                                   from (
	                                                                    select CodEmpresa_Lcf, 
		                                                                       NroTerminal_Lcf, 
		                                                                       DataHora_Lcf, 
		                                                                       Numero_Lcf,
		                                                                       count(*) as qt 
	                                                                    FROM Caixa..LogCaixaSoldaren
                                                                        where codempresa_lcf = {0}
	                                                                    and DataHora_Lcf between '{1}' and '{2}'
                                                                        group by CodEmpresa_Lcf, 
			                                                                     NroTerminal_Lcf, 
			                                                                     DataHora_Lcf, 
			                                                                     Numero_Lcf, 
			                                                                     cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int),
			                                                                     cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf)) as numeric(18, 2))
                                                                   ) as res 
                                                                   where qt > 1 ", Loja, dataInicial, dataFinal).Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), false);

            // Any exception in the rebuild steps ends the cleanup and reaches the caller, so
            // FechamentoOperador does not total a closing on a partial rebuild.
            try {
                // Rebuilds cupomformapagto and then cupomfiscal for the store and period in one
                // batch: it copies SELECT DISTINCT * into a table variable, deletes the period's
                // rows and inserts the copies back. DISTINCT compares every column, so only rows
                // equal in all columns collapse; two payments of 10.00 that differ only in NSU
                // both stay. The inserts have no column lists, so the table variables' layouts
                // must follow the tables' column order, and a column added to either table breaks
                // this batch. The eighteen format arguments repeat Loja and the two dates six
                // times.
                db.ExecuteNonQuery(DbHelper.CriarComando(String.Format(@"SET DATEFORMAT DMY;
                                                            DECLARE  @TTcupomfiscal as table([NroECF_cf] [varchar](50) NULL,	[NroCupom_cf] [numeric](17, 0) NULL,	[NroCcf_cf] [numeric](17, 0) NULL,	[Sequencia_Cf] [numeric](20, 0) NULL,	[NroOperador_Cf] [numeric](18, 0) NULL,	[NroVendedor_Cf] [numeric](18, 0) NULL,	[CodProduto_Cf] [varchar](30) NULL,	[Quantidade_Cf] [numeric](18, 0) NULL,	[PrecoUnitario_Cf] [numeric](18, 2) NULL,	[Desconto_cf] [numeric](18, 2) NULL,	[PrecoTotal_Cf] [numeric](18, 2) NULL,	[DataHora_Cf] [datetime] NULL,	[Tributacao_Cf] [varchar](1) NULL,	[Aliquota_Cf] [numeric](18, 2) NULL,	[Cliente_cf] [numeric](18, 0) NULL,	[Status_Cf] [varchar](2) NULL,	[CodEmpresa_cf] [int] NULL,	[TipoPreco_cf] [int] NULL,	[PreVenda_cf] [numeric](18, 0) NULL,	[Gerente_cf] [varchar](50) NULL,[PrecoCad_cf] [numeric](18, 2) NULL,[CodPrecificacao_cf] [int] NULL) ;
                                                            DECLARE @TTcupomformapagto as table(	[NroEcf_cfp] [varchar](50) NULL,	[NroCupom_Cfp] [numeric](18, 0) NULL,	[CodFPagto_Cfp] [numeric](18, 0) NULL,	[TipoVenda_Cfp] [int] NULL,	[Valor_Cfp] [numeric](18, 2) NULL,	[DataHora_Cfp] [datetime] NULL,	[NroTransacao_cfp] [numeric](18, 0) NULL,	[nsu_cfp] [varchar](200) NULL,	[Gnf_cfp] [int] NULL,	[CodEmpresa_cfp] [int] NULL);
                                                            insert into @TTcupomformapagto 
                                                            select distinct * from CAIXA..cupomformapagto 
                                                            where CodEmpresa_cfp= {0} 
                                                            AND DataHora_Cfp between '{1}' AND '{2}'
                                                            delete from CAIXA..cupomformapagto 
                                                            where CodEmpresa_cfp= {3} 
                                                            AND DataHora_Cfp between '{4}' AND '{5}'
                                                            insert into CAIXA..cupomformapagto select * from @TTcupomformapagto 
                                                            where CodEmpresa_cfp= {6} AND DataHora_Cfp between '{7}' AND '{8}'
                                                            insert into @TTcupomfiscal 
                                                            select distinct * from CAIXA..cupomfiscal
                                                            where CodEmpresa_cf= {9} 
                                                            AND DataHora_Cf between '{10}' AND '{11}'
                                                            delete from CAIXA..cupomfiscal 
                                                            where CodEmpresa_cf= {12} 
                                                            AND DataHora_Cf between '{13}' AND '{14}'
                                                            insert into CAIXA..cupomfiscal
                                                            select * from @TTcupomfiscal 
                                                            where CodEmpresa_cf= {15} AND DataHora_Cf between '{16}' AND '{17}'",Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal), 120, CommandType.Text), eTipoReplicacao.Nenhum, null, true);

                // The reader supplies the store at position 0 and the sale number at position 1.
                // These, with the two dates, fill the filters of both the delete and the reinsert.
                while (readerFechaCaixa.Read())
                {
                    // Decrypts every LogCaixa row of this sale in the period into a table
                    // variable. Col1, Col3, Col6 and Col9 are cast to int, Col4 and Col8 to
                    // numeric(18,2), and Col5 and Col7 to numeric(18,0). It then deletes the rows
                    // and inserts the distinct copies re-encrypted. The casts normalise the text
                    // before DISTINCT: stored '12.5' and '12.50' both become 12.50. The
                    // re-encrypted text is that of the cast value held in varchar(100), so 12.5
                    // comes back as '12.50'. Seq_lc takes part in DISTINCT, so rows with different
                    // sequences survive.
                    db.ExecuteNonQuery(DbHelper.CriarComando(string.Format(@"DECLARE  @TTcupomfiscal as table([CodEmpresa_Lc] [int] NULL,[NroTerminal_Lc] [varchar](20) NULL, [Numero_Lc] [numeric](17, 0) NULL,[DataHora_Lc] [datetime] NULL,[NroOperador_Lc] [numeric](18, 0) NULL,[Col1_Lc] varchar(100) NULL,[Col2_Lc] varchar(100) NULL,[Col3_Lc] varchar(100) NULL,[Col4_Lc] varchar(100) NULL,[Col5_Lc] varchar(100) NULL,[Col6_Lc] varchar(100) NULL,[Col7_Lc] varchar(100) NULL,[Col8_Lc] varchar(100) NULL,[Col9_Lc] varchar(100) NULL,[Seq_lc] [int] NULL); 
                                                                 insert into @TTcupomfiscal
                                                                 select Distinct CodEmpresa_lc, 
	                                                                    NroTerminal_lc, 
	                                                                    Numero_Lc, 
	                                                                    DataHora_lc, 
	                                                                    NroOperador_lc, 
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lc)) as int), 
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lc)) as VARCHAR), 
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lc)) as int), 
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as Numeric(18, 2)), 
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col5_Lc)) as Numeric(18, 0)),
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col6_Lc)) as int),  
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col7_Lc)) as Numeric(18, 0)),
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col8_Lc)) as Numeric(18, 2)),
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col9_Lc)) as int),
	                                                                    Seq_Lc 
                                                                 FROM Caixa..LogCaixa 
                                                                 where CodEmpresa_Lc = {0} 
                                                                 AND Numero_Lc = {1}
                                                                 AND DataHora_Lc between '{2}' AND '{3}'
                                                                 delete from CAIXA..LogCaixa 
                                                                 where CodEmpresa_Lc = {4} 
                                                                 AND Numero_Lc = {5} 
                                                                 AND DataHora_Lc between '{6}' AND '{7}'
                                                                 insert into CAIXA..LogCaixa(CodEmpresa_lc, NroTerminal_lc, Numero_lc, DataHora_lc, NroOperador_lc, Col1_lc, Col2_lc, Col3_lc, Col4_lc, Col5_lc, Col6_lc, Col7_lc, Col8_lc, Col9_lc,Seq_Lc)
                                                                 select CodEmpresa_lc, 
	                                                                    NroTerminal_lc, 
	                                                                    Numero_Lc, 
	                                                                    DataHora_lc, 
	                                                                    NroOperador_lc, 
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col1_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col2_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col3_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col4_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col5_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col6_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col7_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col8_lc),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, col9_lc),
	                                                                    Seq_lc 
                                                                 from @TTcupomfiscal
                                                                 WHERE CodEmpresa_Lc = {8}  
                                                                 AND Numero_Lc = {9}; ", readerFechaCaixa.GetValue(0), readerFechaCaixa.GetValue(1), dataInicial, dataFinal, readerFechaCaixa.GetValue(0), readerFechaCaixa.GetValue(1), dataInicial, dataFinal, readerFechaCaixa.GetValue(0), readerFechaCaixa.GetValue(1)).Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), eTipoReplicacao.Nenhum, null, true);
                }

                // Log payment duplicates are rebuilt per sale number alone; the value at position
                // 3 becomes the only sale filter.
                while (readerFechaCaixaSoldaren.Read())
                {
                    // Copies every LogCaixaSoldaren row of this store and sale number into a table
                    // variable, with Col1 decrypted as int, Col2 as numeric(18,2) and Col3 as
                    // plain text. It then deletes those rows and inserts the distinct ones
                    // re-encrypted. No date or terminal filter applies here, so all payments with
                    // this sale number in the store are rebuilt, whatever their date or terminal.
                    // DataHora_Lcf is part of each row, so equal payments at different times stay
                    // separate.
                    db.ExecuteNonQuery(DbHelper.CriarComando(string.Format(@"DECLARE  @TTcupomfiscal as table([CodEmpresa_Lcf] [int] NULL,[NroTerminal_Lcf] [varchar](20) NULL, [DataHora_Lcf] [datetime] NULL, [Numero_Lcf] [numeric](17, 0) NULL, [Col1_Lcf] varchar(100) NULL,[Col2_Lcf] varchar(100),[Col3_Lcf] varchar(200) NULL ) ;  
                                                                 insert into @TTcupomfiscal 
                                                                 select Distinct CodEmpresa_Lcf, 
	                                                                    NroTerminal_Lcf, 
	                                                                    DataHora_Lcf, 
	                                                                    Numero_Lcf, 
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int),
	                                                                    cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf)) as numeric(18, 2)),
	                                                                    convert(varchar(200), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf))
                                                                 FROM Caixa..LogCaixaSoldaren 
                                                                 where CodEmpresa_Lcf = {0} AND Numero_Lcf = {1} 
                                                                 delete from CAIXA..LogCaixaSoldaren 
                                                                 where CodEmpresa_Lcf = {2} AND Numero_Lcf = {3}                          
                                                                 insert into CAIXA..LogCaixaSoldaren(CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, Col1_Lcf, Col2_Lcf, Col3_Lcf) 
                                                                 select CodEmpresa_Lcf, 
	                                                                    NroTerminal_Lcf, 
	                                                                    DataHora_Lcf, 
	                                                                    Numero_Lcf, 
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf), 
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf),
	                                                                    ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf)
                                                                 from @TTcupomfiscal  
                                                                 WHERE CodEmpresa_Lcf = {4} 
                                                                 AND Numero_Lcf = {5};", Loja, readerFechaCaixaSoldaren.GetValue(3), Loja, readerFechaCaixaSoldaren.GetValue(3), Loja, readerFechaCaixaSoldaren.GetValue(3)).Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), eTipoReplicacao.Nenhum, null, true);
                }


            } catch {
                // Rethrows the caught exception unchanged; the finally block then disposes both
                // readers before the exception leaves the method.
                throw;
            } finally {
                // Both readers are disposed whether the rebuild succeeds or throws. They were
                // opened before the first rebuild statement and stay open while the loops issue
                // further commands on db.
                readerFechaCaixa.Dispose();
                readerFechaCaixaSoldaren.Dispose();
            }

        }
        /// <summary>
        /// Returns an open reader with one row per payment form: Codigo, Formapagto, Total, Cupons,
        /// Valor. Rows are ordered by Tp and then Codigo, so the DINHEIRO row (Tp 0) comes before
        /// the other forms. The caller must dispose the reader; RetonalListaFechaCaixa maps it by
        /// position. An operador above 0 limits the sales to that operator. A value of 0 or below
        /// takes every operator but still files the keys under that operador value, which the later
        /// lookups by Operador match. Log sale keys are stored even when OclVendFI is true.
        /// </summary>
        public static IDataReader FechamentoOperador(int Loja, int operador, DateTime dataInicial, DateTime dataFinal, Boolean OclVendFI = false) {

            // Deduplication runs first because the totals below sum raw payment rows; a doubled
            // 20.00 payment would otherwise add 40.00.
            LimparDuplicidades(Loja, operador, dataInicial, dataFinal);
            // Prepares the sale keys in one batch. It first drops every 'W_FechaCaixa' row whose
            // DataRefFinal is more than three months old; a null DataRefFinal counts as a fixed
            // early date, so those rows go too. It then drops this store and operator's rows whose
            // DataRefInicial falls on the same calendar day. Finally it inserts one row per
            // distinct fiscal sale (Status F or N) and log sale in the range. Operador 7 adds "AND
            // NROOPERADOR_CF = 7" and its log twin; 0 adds nothing. The insert has no column list,
            // so the value order must match the table's columns.
            db.ExecuteNonQuery(DbHelper.CriarComando(string.Format(@"SET DATEFORMAT DMY;
                                                        DELETE FROM CAIXA..FECHAMENTOCAIXATEMP
                                                        WHERE SituacaoCaixa = 'W_FechaCaixa' 
                                                        AND CAST(COALESCE(DataRefFinal,'01/01/2014') as DATE) < DATEADD(month,-3,GETDATE());

                                                        DELETE FROM CAIXA..FECHAMENTOCAIXATEMP 
                                                        WHERE SituacaoCaixa = 'W_FechaCaixa' 
                                                        AND CodEmpresa = {0} 
                                                        AND Operador = {1} 
                                                        AND CAST(DataRefInicial AS DATE) = '{2}'; 
                                                        
                                                        INSERT INTO CAIXA..FECHAMENTOCAIXATEMP
                                                        SELECT Distinct 'W_FechaCaixa', {3} ,NroCupom_cf, {4}, NroECF_cf, '{5}', '{6}'  from CAIXA..cupomfiscal
                                                        WHERE Status_Cf IN ('F', 'N')
                                                        AND CodEmpresa_cf = {7}
                                                        AND DataHora_Cf BETWEEN '{8}' AND '{9}'
                                                        {10}
                                                        UNION ALL
                                                        SELECT  Distinct 'W_FechaCaixa', {11},Numero_Lc, {12}, NroTerminal_Lc, '{13}', '{14}' FROM CAIXA..LogCaixa
                                                        WHERE CodEmpresa_Lc = {15}
                                                        AND DataHora_Lc BETWEEN '{16}' AND '{17}'
                                                        {18};",Loja, operador, dataInicial.ToString("dd/MM/yyyy"), operador, Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, operador > 0 ? string.Format("AND NROOPERADOR_CF = {0}", operador) : "", operador, Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, operador > 0 ? string.Format(" AND NroOperador_Lc = {0}", operador) : "" ), 120, CommandType.Text), eTipoReplicacao.Nenhum, null, true);

            // Fiscal half of the totals. The Tp 0 branch puts every payment with code 1 or lower,
            // including codes -1 and -2 that DetalhaFormaPagtoCupom labels TROCO and DESCONTO,
            // into one DINHEIRO row with code 1. Its Valor is always 0, since the CASE adds only
            // codes above 1. The Tp 1 branch starts from formapagto with a left join, so each form
            // above code 1 appears even without payments, with Total 0 and Cupons 0. Sales are
            // matched by text key: sale 1234 on terminal ECF01 gives '1234;ECF01', looked up by
            // store, operator and the stored dataInicial.
            string strSql = string.Format(@"SELECT Codigo,
	                            Formapagto,
	                            SUM(Total) as Total,
	                            SUM(Cupons) as Cupons,
	                            SUM(valor) as Valor 
                        FROM( 
	                        Select 0 as Tp,
		                           1 as Codigo,
		                           'DINHEIRO' as Formapagto,
		                           coalesce(sum(cfp.valor_cfp),0) as Total,
		                           count(distinct cfp.nrocupom_cfp) as Cupons,
		                           sum( case  WHEN codfpagto_cfp >1 then coalesce(cfp.valor_cfp,0) else  0 end) as Valor 
	                        from CAIXA..cupomformapagto as cfp 
	                        where cfp.CodEmpresa_cfp = {0} 
	                        and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in	
															                        (Select cast(NroCupom as varchar(20)) +';' + NroTerminal from CAIXA..FECHAMENTOCAIXATEMP 
									                             where SituacaoCaixa = 'W_FechaCaixa' 
									                         and Operador = {1}  
									                         and CodEmpresa= {2} 
									                         and DataRefInicial= '{3}'
									                        ) 
	                        and codfpagto_cfp<=1 
                            UNION ALL 
                            Select 1 as Tp,
		                           fp.Codigo_fp as Codigo,
		                           fp.descricao_fp as Formapagto,
		                           coalesce(sum(cfp.valor_cfp),0) as Total,
		                           count(distinct cfp.NroCupom_cfp) as Cupons,
		                           sum( case  WHEN fp.codigo_fp >1 then coalesce(cfp.Valor_cfp,0) else  0 end) as Valor 
	                        from CAIXA..formapagto as fp 
	                        left join CAIXA..CupomFormaPagto as cfp on(fp.codigo_fp=cfp.CodFpagto_Cfp 
	                        and cfp.CodEmpresa_cfp = {4}
                            and CAST(cfp.NRoCupom_cfp as varchar) +';' + NroEcf_Cfp in
			                                                        (Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FECHAMENTOCAIXATEMP
                                                                         where SituacaoCaixa = 'W_FechaCaixa'
                                                                         and Operador = {5}
                                                                         and CodEmpresa = {6}
                                                                         and DataRefInicial = '{7}'
			                                                        )
	                        ) where codigo_fp> 1
                            group by fp.codigo_fp,fp.descricao_fp", Loja, operador, Loja, dataInicial, Loja, operador, Loja, dataInicial);

            // When OclVendFI is true, payments from LogCaixaSoldaren are left out of the totals.
            // The inner join here leaves out forms that have no log payments, but the outer
            // grouping still merges them with the fiscal rows.
            if (!OclVendFI) {
                // Log half, with the same shape: the form code comes from decrypted Col1_Lcf and
                // the value from decrypted Col2_Lcf. Its Tp, Codigo and Formapagto values line up
                // with the fiscal rows, so the outer GROUP BY merges them. For example, a fiscal
                // DINHEIRO total of 80.00 and a log one of 20.00 become a single row of 100.00.
                // Column names come from the first select of the union, so the unaliased columns
                // here still come out as Tp and the other fiscal names.
                strSql += string.Format(@" UNION ALL 
                          Select 0,
                                 1 as Codigo,'DINHEIRO' as Formapagto,
	                             coalesce(sum( CAST(convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))),0) as Total,
	                             count(distinct cfp.Numero_Lcf) as Cupons,
	                             sum( case  WHEN CAST( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) >1 then coalesce(CAST( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2)),0) else  0 end) as Valor 
                          from CAIXA..LogCaixaSoldaren as cfp 
                          where cfp.CodEmpresa_Lcf = {0}
                          and CAST(cfp.Numero_Lcf as varchar) +';' + nroTerminal_Lcf in
															                             (Select cast(NroCupom as varchar(20)) +';' + NroTerminal from CAIXA..FECHAMENTOCAIXATEMP 
										                              where SituacaoCaixa = 'W_FechaCaixa' 
										                          and Operador = {1}  
										                          and CodEmpresa = {2} 
										                          and DataRefInicial= '{3}'
									                             ) 
                          and CAST( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int)<=1 
                          UNION ALL 
                          Select 1,
                                 fp.Codigo_fp as Codigo,
	                             fp.descricao_fp as Formapagto,
	                             coalesce(sum( CAST(convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))),0) as Total,
	                             count(distinct cfp.Numero_Lcf) as Cupons,
	                             sum( case  WHEN fp.codigo_fp >1 then coalesce(CAST( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2)),0) else  0 end) as Valor 
	                             from CAIXA..formapagto as fp 
	                             inner join CAIXA..LogCaixaSoldaren as cfp on(fp.codigo_fp=cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) 
	                             and cfp.CodEmpresa_Lcf = {4} 
	                             and CAST(cfp.Numero_Lcf as varchar) +';' + NroTerminal_Lcf in(Select cast(NroCupom as varchar(20)) +';' + NroTerminal from CAIXA..FECHAMENTOCAIXATEMP 
									                             where SituacaoCaixa = 'W_FechaCaixa' 
										                                   and Operador = {5}  
										                                   and CodEmpresa = {6} 
										                                   and DataRefInicial= '{7}'
									                                   )
	                             ) where codigo_fp>1 
	                             group by fp.codigo_fp,fp.descricao_fp ", Loja, operador, Loja, dataInicial, Loja, operador, Loja, dataInicial);
            }
            // Closes the derived table Res and sums its rows per Codigo, Tp and Formapagto. Cupons
            // adds the per-branch distinct counts. Each count is of sale numbers alone, so sale
            // 1234 on two terminals counts once within a branch.
            strSql += " ) AS Res Group by Codigo,tp,Formapagto order by Tp,Codigo ";
            // The token is replaced once, after both halves are assembled, so the replacement also
            // reaches the optional log half.
            strSql = strSql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha));

            // The reader is returned open and is not disposed here; closing it is left to whoever
            // consumes the rows.
            IDataReader readerFechaCaixa = db.GetDataReader(DbHelper.CriarComando(strSql, 120, CommandType.Text), false);
            
            return readerFechaCaixa;
        }

        /// <summary>
        /// Lists each payment of the store's sales whose payment sum differs from the item sum,
        /// with the customer name. Before listing, it gives each of this operator's sales that has
        /// no payment at all one code 1 payment of the item total minus 0.01, first in the fiscal
        /// tables and then in the log tables. Errors there are caught and ignored, so the listing
        /// still runs. A sale of 30.00 with no payment receives 29.99, and since 29.99 differs from
        /// 30.00 it then appears in the list.
        /// </summary>
        public static DataTable DetalhaFormaPagtoVendErradas(int Loja, int operador, DateTime dataInicial, DateTime dataFinal, Boolean OclVendFI = false) {

            try {
                // The left join sums existing payments per store, terminal and sale; Pagto.Valor
                // is Null selects sales with no payment rows. Only Status F or N items with
                // NroOperador_cf equal to operador count, so an operador of 0 matches only sales
                // of operator 0. Grouping by DataHora_cf gives one payment per item timestamp.
                // Items of 20.00 at one time and 10.00 at another produce payments of 19.99 and
                // 9.99. The insert fills six columns and leaves the rest of the row unset.
                db.ExecuteNonQuery(DbHelper.CriarComando(string.Format(@"SET DATEFORMAT DMY;
                                                            insert into caixa..cupomformapagto(nroEcf_cfp,NroCupom_cfp,CodFPagto_cfp,Valor_cfp,DataHora_cfp,CodEmpresa_cfp)
                                                            select nroEcf_cf,
	                                                               NroCupom_cf,
	                                                               1,
	                                                               SUM(PrecoTotal_cf)-0.01,
	                                                               DataHora_cf,
	                                                               CodEmpresa_Cf 
                                                            from CAIXA..cupomfiscal
                                                            left join ( 
		                                                            select CodEmpresa_cfp, 
				                                                               nroecf_cfp,
				                                                               NroCupom_cfp,
				                                                               SUM(Valor_Cfp) as valor 
			                                                            from CAIXA..cupomformapagto 
                                                                        where CodEmpresa_cfp = {0} 
			                                                            AND datahora_cfp between '{1}' and '{2}'
                                                                        group by CodEmpresa_cfp,nroecf_cfp,NroCupom_cfp
                                                            ) as pagto on NroEcf_cfp = NroECF_cf 
                                                            and NroCupom_cf = NroCupom_Cfp 
                                                            and CodEmpresa_cf = CodEmpresa_cfp
                                                            where CodEmpresa_cf = {3} 
                                                            AND datahora_cf between '{4}' and '{5}'
                                                            and Status_Cf IN('F','N') 
                                                            and NroOperador_cf = {6} 
                                                            AND Pagto.Valor is Null
                                                            group by nroEcf_cf,NroCupom_cf,DataHora_cf,CodEmpresa_Cf", Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, operador), 120, CommandType.Text), eTipoReplicacao.Nenhum, null, true);
            } catch {

            }

            try {
                // The same repair for log sales. The new row gets the text '1' as its encrypted
                // code, and the summed decrypted Col4_Lc minus 0.01, cast to varchar, as its
                // encrypted value; items of 30.00 become an encrypted '29.99'. The operator filter
                // reads NroOperador_Lc, and no item status filter applies on this side.
                db.ExecuteNonQuery(DbHelper.CriarComando(string.Format(@"SET DATEFORMAT DMY;
                                                          insert into caixa..LogCaixaSoldaren(nroTerminal_lcf,Numero_lcf,Col1_lcf,Col2_lcf,DataHora_lcf,CodEmpresa_lcf)
                                                          select nroTerminal_Lc,
	                                                              Numero_lc,
	                                                              ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST('1' as Varchar)),ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST((SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)))-0.01) as Varchar)) ,
	                                                              DataHora_Lc,
	                                                              CodEmpresa_Lc 
                                                          from CAIXA..LogCaixa
                                                          left join ( 
	                                                          select CodEmpresa_Lcf,
		                                                              nroTerminal_lcf,
		                                                              Numero_lcf,
		                                                              SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2))) as valor 
	                                                          from CAIXA..LogCaixaSoldaren
	                                                          where CodEmpresa_Lcf = {0} AND datahora_Lcf between '{1}' and '{2}'
                                                              group by CodEmpresa_Lcf,nroTerminal_LCf,Numero_Lcf 
                                                          ) as pagto on NroTerminal_Lcf = NroTerminal_Lc 
                                                          and Numero_lc = Numero_lcf 
                                                          and CodEmpresa_Lc = CodEmpresa_lcf
                                                          where CodEmpresa_Lc = {3} AND datahora_Lc between '{4}' and '{5}'
                                                          and NroOperador_Lc = {6} 
                                                          AND Pagto.Valor is Null 
                                                          group by nroTerminal_Lc,Numero_Lc,DataHora_Lc,CodEmpresa_Lc", Loja, dataInicial, dataFinal, Loja, dataInicial, dataFinal, operador).Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), eTipoReplicacao.Nenhum, null, true);
            } catch {

            }

            // Builds the listing in one batch. CAIXA..Temp, a permanent table, is truncated and
            // refilled with the terminal and sale keys of mismatched sales. The test here is plain
            // valor <> total, so a sale with no payments gives NULL, which never passes, unlike in
            // VerifVendaValErrado. @TTCliente then maps each listed sale to a customer code and
            // name: fiscal sales only where cliente_cf is above 1, log sales from decrypted
            // Col5_Lc. The final select lists each payment of those sales and uses 'CONSUMIDOR
            // FINAL' when no name is found.
            string strSql = string.Format(@"SET DATEFORMAT DMY;
                            declare @CodEmpresa int = {0}
                            declare @DataIni datetime = '{1}'
                            declare @DataFim datetime = '{2}'
                            Truncate table CAIXA..Temp
                            DECLARE @TTCliente as table([NroEcf_cli][varchar](30) NULL,	[NroCupom_cli] [numeric](18, 0) NULL,[CodPessoa_cli] int,[Nome_cli] varchar(150))
                            insert into  CAIXA..Temp(Chave_tmp,Chave2_tmp)
                            select nroecf_cf, 
	                               NroCupom_cf 
                            from(
	                            select nroecf_cf, 
		                               NroCupom_cf, 
		                               SUM(PrecoTotal_Cf) as total 
	                            from CAIXA..cupomfiscal 
                                where CodEmpresa_cf = @CodEmpresa 
	                            AND datahora_cf between  @DataIni and @DataFim 
                                and Status_Cf IN('F','N') 
                                group by nroecf_cf,NroCupom_cf 
                            )as cupons 
                            left join( 
	                            select nroecf_cfp, 
		                               NroCupom_cfp, 
		                               SUM(Valor_Cfp) as valor 
	                            from CAIXA..cupomformapagto
                                where CodEmpresa_cfp = @CodEmpresa 
	                            AND datahora_cfp between  @DataIni and @DataFim
                                group by nroecf_cfp, NroCupom_cfp 
                            ) as pagto on NroEcf_cfp = NroECF_cf and NroCupom_cf = NroCupom_Cfp 
                            where valor <> total 
                            UNION all 
                            select nroTerminal_Lc, 
	                               Numero_lc 
                            from( 
	                            select nroTerminal_Lc, 
		                               Numero_lc, 
		                               SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as numeric(18,2))) as total 
		                               from CAIXA..LogCaixa
                                       where CodEmpresa_Lc = @CodEmpresa 
		                               AND datahora_LC between  @DataIni and @DataFim
                                       group by NroTerminal_Lc, Numero_Lc
                            )as cupons 
                            left join( 
	                            select nroTerminal_Lcf, 
		                               Numero_Lcf, 
		                               SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_LcF)) as numeric(18,2))) as valor 
	                            from CAIXA..LogCaixaSoldaren 
                                where CodEmpresa_Lcf = @CodEmpresa 
	                            AND datahora_Lcf between  @DataIni and @DataFim
                                group by NroTerminal_Lcf, Numero_Lcf 
                            ) as pagto on pagto.NroTerminal_Lcf = cupons.NroTerminal_Lc 
                            and pagto.Numero_Lcf = cupons.Numero_Lc
                            where valor <> total
                            insert into @TTCliente
                            SELECT Res.*,
	                               (Select top 1 Pessoa.Nome FROM DETNEW..Pessoa where CodPessoa = Cliente_cf) 
	                                FROM ( select Distinct nroecf_cf, nrocupom_cf, cliente_cf 
		                               from caixa..cupomfiscal 
                                           inner join CAIXA..Temp on Chave_tmp = NroEcf_cf and Chave2_tmp = NroCupom_Cf
                                           where CodEmpresa_cf = @CodEmpresa AND datahora_cf between @DataIni and @DataFim and cliente_cf > 1
                                           UNION ALL 
                                           Select Distinct NroTerminal_lc, Numero_lc, cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col5_Lc)) as numeric(18,2)) 
		                               from caixa..logcaixa 
                                           inner join CAIXA..Temp
                                           on Chave_tmp = NroTerminal_lc and Chave2_tmp = numero_lc
                                           where CodEmpresa_lc = @CodEmpresa 
		                               AND datahora_lc between @DataIni and @DataFim
                            )as Res
                            SELECT Res.*, COALESCE(Cli.Nome_cli,'CONSUMIDOR FINAL') as Cliente 
                            FROM(
	                            Select fp.Codigo_fp as Codigo, 
		                               nroecf_cfp, 
		                               fp.descricao_fp as FormaPagto, 
		                               cfp.valor_cfp as Total, 
		                               cfp.nrocupom_cfp as Cupom, 
		                               DataHora_cfp as DataHora,
                                       Nsu_Cfp 
                                 from CAIXA..formapagto as fp 
	                             inner join CAIXA..cupomformapagto as cfp on fp.codigo_fp= cfp.codFPagto_cfp 
	                             and cfp.CodEmpresa_cfp = @CodEmpresa 
                                 inner join  CAIXA..Temp on Chave_tmp = NroEcf_cfp and Chave2_tmp = NroCupom_Cfp 
                                 WHERE Codempresa_cfp = @CodEmpresa and Datahora_cfp between @DataIni and @DataFim
                                 UNION ALL 
	                             Select fp.Codigo_fp as Codigo, 
		                                NroTerminal_lcf, 
			                            fp.descricao_fp as FormaPagto, 
			                            cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_LcF)) as numeric(18,2)) as Total,
			                            cfp.Numero_Lcf as Cupom,
			                            DataHora_Lcf as DataHora,
                                        '' as Nsu_Cfp 
	                             from CAIXA..formapagto as fp 
	                             inner join CAIXA..LogCaixaSoldaren as cfp on fp.codigo_fp = cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_LcF)) as int) 
	                             and cfp.CodEmpresa_Lcf = @CodEmpresa
                                 inner join  CAIXA..Temp on Chave_tmp = NroTerminal_lcf and Chave2_Tmp = Numero_lcf 
                                 WHERE cfp.CodEmpresa_Lcf= @CodEmpresa and datahora_LCf between @DataIni and @DataFim
                            )as res
                            left join @TTCliente cli on NroEcf_cli = NroEcf_cfp and NroCupom_cli = Cupom",Loja, dataInicial, dataFinal);
            // The final select is the only statement in the batch that returns rows, so it becomes
            // the table. It joins formapagto with inner joins, so payments whose code has no
            // formapagto row are not listed.
            return db.GetDataTable(DbHelper.CriarComando(strSql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), false);
        }

        /// <summary>
        /// Returns the discount total: the sum of code -2 payments for the sales FechamentoOperador
        /// stored under this store, operator and start date. The batch holds a fiscal SELECT
        /// followed by a log SELECT that compares decrypted Col1_Lcf with -2 and sums decrypted
        /// Col2_Lcf. The date filter uses the same dataInicial text that FechamentoOperador stored,
        /// so a different start time finds no keys.
        /// </summary>
        public static double GetTotalDesconto(int Loja, int operador, DateTime dataInicial)
        {
            try {
                string sqlDesc = string.Format(@"SET DATEFORMAT DMY;
                             Select SUM(cfp.valor_cfp) as Total 
                             from CAIXA..CupomFormaPagto as cfp
                             WHERE  cfp.CodEmpresa_cfp= {0} 
                             and CAST(cfp.nrocupom_cfp as varchar) + ';' + nroecf_cfp in(
							                            Select NroCupom +';'+ NroTerminal from CAIXA..FechamentoCaixaTemp
							                            where SituacaoCaixa ='W_FechaCaixa' 
							                            and Operador = {1}
							                            and CodEmpresa = {2} 
							                            and DataRefInicial = '{3}'
                             ) AND cfp.CodFPagto_cfp = '-2';
                             Select SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))) as Total
                             from CAIXA..LogCaixaSoldaren as cfp 
                             WHERE  cfp.CodEmpresa_Lcf= {4} 
                             and CAST(cfp.numero_Lcf as varchar) +';' + NroTerminal_lcf in(
							                              Select NroCupom +';'+ NroTerminal from CAIXA..FechamentoCaixaTemp
							                              where SituacaoCaixa ='W_FechaCaixa' 
							                              and Operador = {5}
							                              and CodEmpresa = {6} 
							                              and DataRefInicial = '{7}'
							                             ) 
                             AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) = '-2'", Loja, operador, Loja, dataInicial, Loja, operador, Loja, dataInicial);
            
                                                 // The "0" prefix turns a missing result into "0",
                                                 // because null and DBNull both concatenate as empty
                                                 // text; with no matching payments the method returns
                                                 // 0. Any other result is turned into text and parsed
                                                 // back with the current culture. A result that does
                                                 // not parse after the prefix, such as "0-5.00" from
                                                 // a negative sum, throws and ends in the catch.
                                                 return Convert.ToDouble("0" + db.ExecuteScalar(DbHelper.CriarComando(sqlDesc.Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), false));
            }catch
            {
                // Any failure, whether building the command, running it or parsing the result,
                // returns 0, so a caller sees the same value for an error as for no discount.
                return 0;
            }

        }
        /// <summary>
        /// Lists the payments of one form for the sales FechamentoOperador stored under this store,
        /// operator and start date, each with the customer name. FormaPg "1" gives the cash view;
        /// any other value lists each payment of that form code as its own row. OclVendFI true
        /// drops the log rows from either view. FormaPg must parse as a whole number: "007" is
        /// written as 7, "x" throws FormatException, and null takes the else branch, where
        /// long.Parse throws ArgumentNullException.
        /// </summary>
        public static DataTable DetalhaFormaPagto(int Loja, int operador, DateTime dataInicial, String FormaPg, Boolean OclVendFI = false)


        {

            // @TTPES maps each stored sale key to a customer name. Fiscal items left-join
            // DETNEW..Pessoa on Cliente_cf and log items on decrypted Col5_Lc, and COALESCE turns
            // a missing person into an empty name. It holds one row per item, not per sale, so the
            // lookups below take TOP 1. The sale number is cast to varchar on insert and converted
            // back into the numeric NroCupom column.
            var sql = string.Format(@"declare @TTPES as table(CodEmpresa int,NroCupom numeric(18,0),nroEcf varchar(25),NomePes varchar(300))
                         insert into @TTPES
                         select CodEmpresa_cf,
	                            CAST(nrocupom_cf as varchar), 
	                            nroecf_cf,
	                            COALESCE(Pessoa.nome, '') 
                         from caixa..cupomfiscal 
                         left join detnew..pessoa on pessoa.codpessoa = Cliente_cf 
                         WHERE  CodEmpresa_cf = {0} 
                         and CAST(nrocupom_cf as varchar) + ';' + nroecf_cf  in(Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
							                            where SituacaoCaixa = 'W_FechaCaixa' 
							                            and Operador= {1} 
							                            and CodEmpresa = {2}  
							                            and DataRefInicial = '{3}'
							                           )
                         UNION ALL  
                         select CodEmpresa_Lc,
	                            CAST(numero_Lc as varchar), 
	                            nroterminal_lc, COALESCE(Pessoa.nome, '')  
                         from caixa..LogCaixa
                         left join detnew..pessoa on pessoa.codpessoa = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as numeric(18,2)) 
                         WHERE  CodEmpresa_Lc = {4} 
                         and CAST(numero_Lc as varchar) + ';' + nroTerminal_Lc  in(Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
							                               where SituacaoCaixa = 'W_FechaCaixa' 
							                               and Operador= {5} 
							                               and CodEmpresa = {6}  
							                               and DataRefInicial = '{7}') ", Loja, operador, Loja, dataInicial, Loja, operador, Loja, dataInicial);
            // Cash view. Codes -2, -1 and 1 are summed per sale and calendar day into one DINHEIRO
            // row. Code -3 rows are summed per sale, day and NSU into rows labelled DEVOLUCAO.
            // Both kinds carry Codigo 1. For example, code 1 of 50.00 and code -1 of 3.00 on the
            // same day give one DINHEIRO row of 53.00, with values summed as stored. The DINHEIRO
            // DataHora comes from a TOP 1 subquery without ORDER BY, so it is one of the sale's
            // payment times rather than a chosen one.
            if (FormaPg == "1") {
                sql += string.Format(@"SET DATEFORMAT DMY;
                            SELECT * 
                            FROM(
	                            Select 1 as Codigo,
		                               nroecf_cfp,
		                               'DINHEIRO' as FormaPagto,
		                               SUM(cfp.valor_cfp) as Total,
		                               cfp.nrocupom_cfp as Cupom, 
		                               (SELECT TOP 1 DataHora_cfp FROM CAIXA..CUPOMFormaPagto  as cpp 
		                                WHERE cpp.nroCupom_cfp  = cfp.nrocupom_cfp 
			                            and cpp.codempresa_cfp = cfp.codempresa_cfp 
			                            and cpp.nroecf_cfp = cfp.nroecf_cfp
			                           ) as DataHora,
                                        (SELECT top(1) NomePes From @TTPES 
			                             WHERE NroCupom = cfp.nrocupom_cfp 
			                             and  codempresa = cfp.codempresa_cfp 
			                             and NroEcf = cfp.NroEcf_cfp) AS Cliente,
			                            '' as NSU 
                            from CAIXA..cupomformapagto as cfp
                            WHERE cfp.CodEmpresa_cfp = {0}
                            and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in(Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
							                                                           where SituacaoCaixa = 'W_FechaCaixa' 
							                                                           and Operador= {1} 
							                                                           and CodEmpresa = {2}  
							                                                           and DataRefInicial = '{3}'
								                               )  
                            AND Cfp.CodFPagto_Cfp IN(-2,-1,1) 
                            GROUP by CodEmpresa_cfp,
                                     nroecf_cfp,
		                             nrocupom_cfp,
		                             CONVERT(date,DataHora_Cfp),
		                             nroEcf_cfp
                            UNION ALL 
                            Select 1 as Codigo, 
	                               nroecf_cfp,
	                               'DEVOLUCAO' as FormaPagto,
	                               SUM(cfp.valor_cfp) as Total,
	                               cfp.nrocupom_cfp as Cupom,
	                               CONVERT(date,DataHora_Cfp) as DataHora,
                                   (SELECT top 1 NomePes From @TTPES 
	                                WHERE NroCupom = cfp.nrocupom_cfp 
		                            and  codempresa = cfp.codempresa_cfp 
		                            and NroEcf = cfp.NroEcf_cfp) AS Cliente,
		                            NSU_cfp 
                            from CAIXA..cupomformapagto as cfp 
                            WHERE cfp.CodEmpresa_cfp= {4} 
                            and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in( Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
									                                where SituacaoCaixa = 'W_FechaCaixa' 
									                                    and Operador= {5} 
									                                    and CodEmpresa = {6}  
									                                    and DataRefInicial = '{7}'
									                            )  
                            AND Cfp.CodFPagto_Cfp IN(-3) 
                            GROUP by CodEmpresa_cfp,
	                                 nrocupom_cfp,
		                             CONVERT(date,DataHora_Cfp),
		                             Nsu_cfp,
		                             nroEcf_cfp",Loja, operador, Loja, dataInicial, Loja, operador, Loja, dataInicial);

                // Log rows for the cash view, built the same way from decrypted Col1_Lcf (code)
                // and Col2_Lcf (value); both log branches give empty NSU text.
                if (!OclVendFI) {
                    sql += string.Format(@" UNION ALL 
                                Select 1 as Codigo,
	                                   nroterminal_lcf,
	                                   'DINHEIRO' as FormaPagto,
	                                   SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))) as Total,
	                                   cfp.Numero_Lcf as Cupom, 
	                                   (SELECT TOP 1 DataHora_Lcf FROM CAIXA..LogCaixaSoldaren  as cpp 
	                                    WHERE cpp.Numero_Lcf  = cfp.numero_lcf 
		                                and cpp.codempresa_Lcf = cfp.codempresa_Lcf 
		                                and cpp.NroTerminal_Lcf = cfp.NroTerminal_Lcf) as DataHora,
                                       (SELECT top 1 NomePes From @TTPES 
	                                    WHERE NroCupom = cfp.Numero_Lcf 
		                                and  codempresa = cfp.codempresa_Lcf 
		                                and NroEcf = NroTerminal_lcf) AS Cliente,
		                                '' as NSU 
                                from CAIXA..LogCaixaSoldaren as cfp
                                WHERE cfp.CodEmpresa_Lcf = {0} 
                                and CAST(cfp.Numero_Lcf as varchar) +';' + NroTerminal_Lcf in(Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
									                                        where SituacaoCaixa = 'W_FechaCaixa' 
									                                            and Operador= {1} 
									                                            and CodEmpresa = {2}  
									                                            and DataRefInicial = '{3}'
                                                                                ) 
                                AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) IN(-2,-1,1)
                                GROUP by CodEmpresa_Lcf,
	                                     nroterminal_Lcf,
		                                 numero_Lcf,
		                                 CONVERT(date,DataHora_Lcf),
		                                 NroTerminal_lcf
                                UNION ALL 
                                Select 1 as Codigo,
	                                   nroterminal_lcf,
	                                   'DEVOLUCAO' as FormaPagto,
	                                   SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))) as Total,
	                                   cfp.Numero_Lcf as Cupom,
	                                   CONVERT(date,DataHora_Lcf) as DataHora,
                                       (SELECT top 1 NomePes From @TTPES 
	                                    WHERE NroCupom = cfp.Numero_Lcf 
		                                and  codempresa = cfp.codempresa_Lcf 
		                                and NroEcf = NroTerminal_lcf) AS Cliente,
		                                '' as NSU_cfp 
                                from CAIXA..LogCaixaSoldaren as cfp 
                                WHERE cfp.CodEmpresa_Lcf = {4} 
                                and CAST(cfp.Numero_Lcf as varchar) +';' + nroTerminal_Lcf in( Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
									                                       where SituacaoCaixa = 'W_FechaCaixa' 
									                                           and Operador= {5} 
									                                           and CodEmpresa = {6}  
									                                           and DataRefInicial = '{7}'
									                                          ) 
                                AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) IN(-3) 
                                GROUP by CodEmpresa_Lcf,
	                                     numero_Lcf,
		                                 CONVERT(date,DataHora_Lcf),
		                                 NroTerminal_lcf ", Loja, operador, Loja, dataInicial, Loja, operador, Loja, dataInicial);
                }
                // Closes the union as the derived table res and orders by sale number, so rows of
                // different terminals with the same number sit together.
                sql += " ) AS res Order by Cupom ";
            } else {
                // Form view: one row per cupomformapagto payment of the chosen code, with
                // description, value, timestamp, NSU and customer. The left join to formapagto is
                // followed by WHERE fp.codigo_fp = code, which drops any payment without a
                // formapagto match, so it acts as an inner join. Arguments: {0} and {1} are Loja
                // for the join and the filter, {2} is operador, {3} Loja, {4} dataInicial, and {5}
                // the code re-rendered through long.Parse.
                sql += string.Format(@"SET DATEFORMAT DMY;
                            SELECT * 
                            FROM (
	                            Select fp.Codigo_fp as Codigo,
	                                   nroecf_cfp,
		                               fp.descricao_fp as FormaPagto,
		                               cfp.valor_cfp as Total,
		                               cfp.nrocupom_cfp as Cupom,
		                               DataHora_cfp as DataHora,
                                       (SELECT top 1 NomePes From @TTPES 
		                                WHERE NroCupom = cfp.nrocupom_cfp 
			                            and codempresa = cfp.codempresa_cfp 
			                            and NroEcf = NroEcf_cfp
			                            ) AS Cliente,
			                            Nsu_Cfp as NSU 
                            from CAIXA..CupomFormaPagto as Cfp 
                            left join CAIXA..formapagto as fp on fp.codigo_fp=cfp.codFPagto_cfp and cfp.CodEmpresa_cfp ={0}
                            WHERE  cfp.CodEmpresa_cfp= {1} 
                            and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in( Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
							                                                           where SituacaoCaixa = 'W_FechaCaixa' 
							                                                           and Operador= {2} 
							                                                           and CodEmpresa = {3}  
							                                                           and DataRefInicial = '{4}'
							                                                           ) 
                            AND fp.codigo_fp = {5}", Loja, Loja, operador, Loja, dataInicial, long.Parse(FormaPg, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture));
                // Log rows of the chosen code, matched on decrypted Col1_Lcf and valued from
                // decrypted Col2_Lcf, using the same argument order as the fiscal part.
                if (!OclVendFI) {
                    sql += string.Format(@"UNION ALL 
                              Select fp.Codigo_fp as Codigo,
	                                 nroterminal_lcf,
	                                 fp.descricao_fp as FormaPagto,
	                                 cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2)) as Total,
	                                 cfp.Numero_Lcf as Cupom,
	                                 DataHora_Lcf as DataHora,
                                     (SELECT top 1 NomePes From @TTPES 
	                                 WHERE NroCupom = cfp.Numero_Lcf 
		                             and  codempresa = cfp.codempresa_Lcf and NroEcf = NroTerminal_lcf) AS Cliente,
	                                 '' as  NSU 
                             from CAIXA..LogCaixaSoldaren as Cfp 
                             left join CAIXA..formapagto as fp on fp.codigo_fp=cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) 
                             and cfp.CodEmpresa_Lcf = {0}
                             WHERE  cfp.CodEmpresa_Lcf= {1} 
                             and CAST(cfp.numero_Lcf as varchar) +';' + nroTerminal_Lcf in( Select cast(NroCupom as varchar(20)) + ';' + NroTerminal from CAIXA..FechamentoCaixaTemp
									                                                        where SituacaoCaixa = 'W_FechaCaixa' 
									                                                        and Operador= {2} 
									                                                        and CodEmpresa = {3}  
									                                                        and DataRefInicial = '{4}'
									                                                        ) 
                             AND fp.codigo_fp = {5}", Loja, Loja, operador, Loja, dataInicial, long.Parse(FormaPg, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture));

                    
                }
                // Closes the union as Res and orders all rows by sale number.
                sql += " ) as Res ORDER By Cupom";
            }

            // Only the final SELECT returns rows; the @TTPES insert before it returns none, so the
            // table holds the listing alone.
            return db.GetDataTable(DbHelper.CriarComando(sql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), false);
        }
        /// <summary>
        /// Lists every payment of one sale on the day of Data, from 00:00:00 to 23:59:59, in both
        /// table sets. Codes -1 and -2 are labelled TROCO and DESCONTO; other codes take their
        /// formapagto names. Excessoes, when not empty, is a list of quoted 'code;value' literals,
        /// and matching payments are left out. Excessoes must not be null, since its Length is
        /// read. The customer subquery matches sale number and store but not terminal, so with the
        /// same number on two terminals it returns one of their customers.
        /// </summary>
        public static DataTable DetalhaFormaPagtoCupom(int Loja, string NroCupom, DateTime Data, string Excessoes, string NroEcf) {
            String strSql = "";
            // NroCupom must be a whole number. long.Parse with the invariant culture accepts " 42"
            // or "0042", and both become 42 in the SQL. "42a" throws FormatException and a value
            // beyond the long range throws OverflowException, both before any SQL runs.
            string cupom = long.Parse(NroCupom, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);

            // Fiscal part. The left join to formapagto keeps payments whose code has no formapagto
            // row, so codes -1 and -2 still appear with their CASE labels. NroEcf has each quote
            // doubled, so a terminal AB'1 is matched as the literal 'AB''1', and a null NroEcf is
            // matched as an empty terminal. The day bounds are read under SET DATEFORMAT DMY.
            strSql = "SET DATEFORMAT DMY;Select " +
                " codFPagto_cfp " +
                " as Codigo,CASE codFPagto_cfp WHEN '-1' THEN 'TROCO' WHEN '-2' THEN 'DESCONTO' " +
                " ELSE fp.descricao_fp END as FormaPagto,cfp.valor_cfp as Total,cfp.nrocupom_cfp as Cupom,DataHora_cfp" +
                " as DataHora, (SELECT TOP 1 Pessoa.Nome FROM CAIXA..CUPOMFISCAL" +
                " as cf " +
                " LEFT JOIN DETNEW..Pessoa on Pessoa.CodPessoa = Cliente_cf WHERE Cf.NroCupom_Cf = cfp.nrocupom_cfp and cf.codempresa_cf = cfp.codempresa_cfp) AS Cliente " +

                ",Nsu_Cfp as NSU from CAIXA..cupomformapagto as cfp left join CAIXA..FormaPagto as fp on fp.codigo_fp=cfp.codFPagto_cfp and cfp.CodEmpresa_cfp ='" + Loja.ToString() + "' " +
                " WHERE  cfp.CodEmpresa_cfp=" + Loja.ToString() +
                " AND cfp.nrocupom_cfp =" + cupom +
                " and nroecf_cfp ='" + (NroEcf ?? "").Replace("'", "''") + "'" +
                " AND cfp.DataHora_cfp Between  '" + Data.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + Data.ToString("dd/MM/yyyy 23:59:59") + "'";
            // Each fiscal payment becomes the text code;value, with the value cast to
            // numeric(18,2). Code 3 with value 12.5 reads '3;12.50' and is dropped when the list
            // holds that literal. ListaLiterais throws before the query runs if the list is
            // malformed.
            if (Excessoes.Length > 0) {
                strSql = strSql + " AND CAST(codFPagto_cfp as varchar) +';'+ cast(cast(Valor_cfp as numeric(18,2)) as varchar) NOT IN(" + ListaLiterais(Excessoes) + ")";
            }
            // Log part, with the same columns from decrypted Col1_Lcf and Col2_Lcf. NSU is empty
            // text, and the customer comes from LogCaixa's decrypted Col5_Lc for the same store
            // and sale number.
            strSql = strSql + " UNION ALL Select " +
             " cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) " +
             " as Codigo,CASE cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) WHEN '-1' THEN 'TROCO' WHEN '-2' THEN 'DESCONTO' " +
             " ELSE fp.descricao_fp END as FormaPagto,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2)) as Total,cfp.Numero_lcf as Cupom,DataHora_Lcf" +
             " as DataHora, (SELECT TOP 1 Pessoa.Nome FROM CAIXA..LogCaixa" +
             " as cf " +
             " LEFT JOIN DETNEW..Pessoa on Pessoa.CodPessoa = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as numeric(18,2)) WHERE Cf.Numero_lc = cfp.Numero_Lcf and cf.codempresa_Lc = cfp.codempresa_Lcf) AS Cliente " +

             ",'' as NSU from CAIXA..LogCaixaSoldaren as cfp left join CAIXA..FormaPagto as fp on fp.codigo_fp=cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) and cfp.CodEmpresa_Lcf ='" + Loja.ToString() + "' " +
             " WHERE  cfp.CodEmpresa_Lcf=" + Loja.ToString() +
             " AND cfp.Numero_lcf =" + cupom +
             " and NroTerminal_lcf ='" + (NroEcf ?? "").Replace("'", "''") + "'" +
             " AND cfp.DataHora_lcf Between  '" + Data.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + Data.ToString("dd/MM/yyyy 23:59:59") + "'";

            // The log exclusion text is the code, a semicolon and the decrypted value exactly as
            // stored, with no numeric(18,2) step. A list entry '3;12.50' therefore matches only a
            // value stored as '12.50', not one stored as '12.5'.
            if (Excessoes.Length > 0) {
                strSql = strSql + " AND CAST( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF))  as varchar) +';'+ cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as varchar) NOT IN(" + ListaLiterais(Excessoes) + ")";
            }
            // UNION ALL pairs columns by position, so both parts must keep the order Codigo,
            // FormaPagto, Total, Cupom, DataHora, Cliente, NSU.
            return db.GetDataTable(DbHelper.CriarComando(strSql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), false);
        }
        /// <summary>
        /// Lists the item lines of one sale on one terminal in the period. Fiscal items are
        /// included except Status_Cf C, with seller and product names from DETNEW. Log items have
        /// their product code (Col2_Lc), quantity (Col3_Lc), line total (Col4_Lc) and seller code
        /// (Col1_Lc) decrypted. For log items Desco is 0 and Valor is the line total divided by the
        /// quantity at two decimals: 10.00 over 4 gives 2.50, and 10.00 over 3 gives 3.33. A
        /// decrypted quantity of 0 makes the division raise a SQL error for the whole query.
        /// </summary>
        public static DataTable DetalhaItensCupom(int Loja, DateTime dataInicial, DateTime dataFinal, long NroCupom, string NroEcf)
        {
            // Doubling quotes keeps the terminal inside its SQL literal: AB'1 becomes AB''1, and
            // null becomes an empty terminal.
            var ecf = (NroEcf ?? "").Replace("'", "''");
            // The log branch's sale number and terminal are appended after String.Format rather
            // than through placeholders. NroCupom is a long, so its text is plain digits.
            var sql = String.Format(@"SET DATEFORMAT DMY;
                         select NroOperador_Cf as Oper,
	                            NomeVendedor,
	                            CodProduto_Cf,
	                            DescricaoProduto,
	                            Quantidade_Cf as Qtd,
	                            PrecoUnitario_Cf as Valor,
	                            Desconto_cf as Desco,
	                            PrecoTotal_cf as Total 
                         from caixa..cupomfiscal
                         left join DETNEW..Produto on produto.CodProduto = CodProduto_Cf 
                         left join DETNEW..Vendedor on Vendedor.CodVendedor = NroVendedor_Cf
                         where CodEmpresa_cf = {0}
                         and DataHora_Cf between '{1}' and '{2}'
                         and NroCupom_cf = {3} AND NroEcf_cf = '{4}'
                         and Status_Cf <> 'C'
                         UNION ALL 
                         select NroOperador_Lc as Oper,
	                            NomeVendedor,
	                            cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),
	                            DescricaoProduto,
	                            cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as numeric(18,0)) as Qtd,
	                            CAST ((cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) /cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as numeric(18,2))  as Valor,
	                            0 as Desco,
	                            cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) as Total 
                         from caixa..LogCaixa
                         left join DETNEW..Produto on produto.CodProduto = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)
                         left join DETNEW..Vendedor on Vendedor.CodVendedor = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as numeric(18,0))
                         where CodEmpresa_Lc = {5}
                         and DataHora_Lc between '{6}' and '{7}'
                         and Numero_Lc = ", Loja, dataInicial, dataFinal, NroCupom, ecf, Loja, dataInicial, dataFinal) + NroCupom.ToString() + " and NroTerminal_lc = '" + ecf + "'";
            // The batch begins with SET DATEFORMAT DMY, which governs how the date literals in
            // both parts are read.
            return db.GetDataTable(DbHelper.CriarComando(sql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), 120, CommandType.Text), false);
        }
        /// <summary>
        /// Removes one payment matching store, sale, terminal, code and value. TOP(1) removes only
        /// one of several identical rows. A terminal starting with DETFI routes to LogCaixaSoldaren.
        /// The value is sent as text with two decimals and a dot, so 12,5 becomes 12.50.
        /// </summary>
        public static void DeletaFPagamento(int NumLoja, long NroCupom, int CodFpAnt, double Valor, string NroEcf) {
            // A new helper per call, named db, hides the static field; every command in this
            // method runs on it.
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            db.AddParametros("@CodEmpresa", NumLoja);
            db.AddParametros("@NroCupom", NroCupom);
            db.AddParametros("@CodFpAnt", CodFpAnt);
            db.AddParametros("@Valor", Valor.ToString("F2").Replace(",", "."));
            db.AddParametros("@NroEcf", NroEcf);
            // Here the passphrase is passed as a named parameter rather than fetched through
            // cChaveSenha, so DECRYPTBYPASSPHRASE in the log DELETE receives it as a value.
            db.AddParametros("@senhaSoldaren", "SENHA_PLACEHOLDER");
            // The prefix test is case-sensitive; a null NroEcf throws NullReferenceException here,
            // before any delete.
            if (NroEcf.StartsWith("DETFI")) {
                // In the log table the code and value are decrypted and cast before the
                // comparison, so a stored '12.5' equals the parameter '12.50' once both are
                // numeric(18,2). This path touches no receivables.
                db.ExecuteNonQuery("DELETE TOP(1) FROM CAIXA..LogCaixaSoldaren WHere CodEmpresa_Lcf = @CodEmpresa AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int)= @CodFpAnt AND Numero_lcf = @NroCupom and NroTerminal_lcf = @NroEcf AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2)) = @Valor", eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);
            } else {
                // Valor_Cfp is compared with a text parameter that SQL converts to a number, so
                // '12.50' also matches a stored 12.5.
                db.ExecuteNonQuery("DELETE TOP(1) FROM CAIXA..CupomFormaPagto  WHere CodEmpresa_cfp = @CodEmpresa AND CodFPagto_cfp= @CodFpAnt AND NroCupom_cfp = @NroCupom  and NroEcf_cfp = @NroEcf AND Valor_Cfp = @Valor", eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);

                db.AddParametros("@CodFpAnt", CodFpAnt);
                // Convert.ToString gives an empty string for null or DBNull, so a code missing
                // from formapagto leaves strForma empty and skips the receivables step.
                string strForma = Convert.ToString(db.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, System.Data.CommandType.Text));
                // Contains is an ordinal, case-sensitive substring test: CARTAO CREDITO and CHEQUE
                // match, Cartao does not.
                if (strForma.Contains("CARTAO") || strForma.Contains("CHEQU")) {
                    db.LimparParametros();
                    db.AddParametros("@CodEmpresa", NumLoja);
                    db.AddParametros("@CodFpAnt", CodFpAnt);
                    // Removes every receivable of this store whose ChaveNfe is the sale number
                    // text and whose CentroCusto is the form code. That covers all installments
                    // IncluirFPagamento or AlterarFPagamento wrote for that form on the sale, even
                    // when only one of several equal payments was deleted above.
                    db.ExecuteNonQuery("DELETE FROM DETNEW..ContasAReceber Where CodEmpresa = @CodEmpresa AND ChaveNfe='" + NroCupom.ToString() + "' AND CentroCusto = @CodFpAnt ", eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);
                }
            }
        }
        /// <summary>
        /// Adds a payment, then for card or cheque forms creates one receivable per installment. A
        /// terminal starting with DETFI writes to LogCaixaSoldaren.
        /// </summary>
        public static void IncluirFPagamento(int NumLoja, string NumSerieECF, long NroCupom, int CodFpAnt, double Valor, string NSU, int NumParc, DateTime DataFp) {
            // A new helper per call, named db, hides the static field for the rest of the method.
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            if (NumSerieECF.StartsWith("DETFI")) {
                db.AddParametros("@NumSerieEcf", NumSerieECF);
                // On this path only @NumSerieEcf is a parameter. Store, sale, code, value and
                // timestamp are written into the text, with the code and value encrypted as quoted
                // text; code 3 is stored as the encryption of '3'. DataFp is written day first and
                // read under SET DATEFORMAT DMY.
                db.ExecuteNonQuery(("SET DATEFORMAT DMY;Insert into CAIXA..LogCaixaSoldaren(CodEmpresa_Lcf,NroTerminal_Lcf,Numero_Lcf,Col1_Lcf,Col2_Lcf,DataHora_Lcf) values(" + NumLoja.ToString() + ",@NumSerieEcf," + NroCupom.ToString() + ",ENCRYPTBYPASSPHRASE(@senhaSoldaren,'" + CodFpAnt.ToString() + "'),ENCRYPTBYPASSPHRASE(@senhaSoldaren,'" + Geral.Geral.LimpaPrecoSql(Valor.ToString("F")) + "'),'" + DataFp.ToString("dd/MM/yyyy HH:mm:ss") + "')").Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);
            } else {
                // Fiscal path: every value is a parameter. NroTransacao is 0 and gnf is the char
                // '0'. The value text comes from Geral.Geral.FormatarPrecoSQL, and the timestamp
                // from DataFp day first, read under SET DATEFORMAT DMY.
                db.AddParametros("@CodEmpresa", NumLoja);
                db.AddParametros("@NumSerieEcf", NumSerieECF);
                db.AddParametros("@NroCupom", NroCupom);
                db.AddParametros("@CodFpAnt", CodFpAnt);
                db.AddParametros("@Valor", Geral.Geral.FormatarPrecoSQL(Valor));
                db.AddParametros("@DataFp", DataFp.ToString("dd/MM/yyyy HH:mm:ss"));
                db.AddParametros("@NroTransacao_cfp", 0);
                db.AddParametros("@Nsu", NSU);
                db.AddParametros("@gnf_cfp", '0');
                db.ExecuteNonQuery("SET DATEFORMAT DMY;Insert into CAIXA..CupomFormaPagto(CodEmpresa_Cfp,NroEcf_cfp,NroCupom_Cfp,CodFPagto_Cfp,Valor_Cfp,DataHora_Cfp,NroTransacao_cfp,nsu_cfp,gnf_cfp) values(@CodEmpresa, @NumSerieEcf, @NroCupom, @CodFpAnt, @Valor,@DataFp,@NroTransacao_cfp,@Nsu,@gnf_cfp)", eTipoReplicacao.Todos, new int[] { NumLoja }, true, System.Data.CommandType.Text);
            }
            // The form lookup runs after either insert, so a log payment with a card or cheque
            // form also gets receivables.
            db.AddParametros("@CodFpAnt", CodFpAnt);
            // As in DeletaFPagamento, a code missing from formapagto gives an empty description
            // and no receivables.
            string strForma = Convert.ToString(db.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, System.Data.CommandType.Text));

            if (strForma.Contains("CARTAO") || strForma.Contains("CHEQU")) {
                db.LimparParametros();
                db.AddParametros("@CodFpAnt", CodFpAnt);
                db.AddParametros("@Nsu", NSU);
                // Defaults kept when the lookups below fail: no fee, and one day between due
                // dates.
                Double taxa = 0;
                Int32 prazo = 1;
                try {
                    // Prazo is read first. If that read succeeds and the fee lookup or its
                    // conversion throws, the read prazo stays and the fee stays 0.
                    prazo = Convert.ToInt32(db.ExecuteScalar("Select Prazo_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, System.Data.CommandType.Text));
                    taxa = Convert.ToDouble("0.00" + db.ExecuteScalar("Select Taxa_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, System.Data.CommandType.Text));
                } catch {

                }
                // Only a count of 0 becomes 1; a negative count gives the loop below no passes, so
                // no receivable is written.
                NumParc = (NumParc == 0) ? 1 : NumParc;
                // Each installment is rounded to two decimals by formatting with "F" and parsing
                // back in the current culture. For example, 100.00 over 3 gives 33.33 per
                // installment, 99.99 in all.
                Double ValorParcela = Convert.ToDouble((Valor / NumParc).ToString("F"));
                // The fee per installment is the rate as a percent of the installment, rounded the
                // same way. With 33.33 at a rate of 3 it is 0.9999, stored as 1.00, so
                // ValorLiquido is 32.33.
                Double valorTaxa = Convert.ToDouble((ValorParcela * (taxa / 100)).ToString("F"));
                for (int x = 0; x < NumParc; x++) {
                    // NumeroLanc is the store's highest number plus 1, read again before each
                    // insert so consecutive installments get consecutive numbers. A maximum of 41
                    // gives 42, then 43. A store with no receivables starts at 1.
                    int NumLanc = Convert.ToInt32("0" + db.ExecuteScalar(string.Format("(select COALESCE(MAX(numerolanc),0)+1 from DETNEW..ContasAReceber where CodEmpresa = {0})", NumLoja), false, System.Data.CommandType.Text));

                    // Installment x+1 falls due (x+1)*prazo days after DataFp, at midnight; with
                    // prazo 30, three installments fall due 30, 60 and 90 days later. Desconto
                    // holds the fee, ValorLiquido the installment less the fee, and Status is 'A'.
                    // CentroCusto holds the form code and ChaveNfe the sale number text, which the
                    // delete paths use to find these rows.
                    db.ExecuteNonQuery("SET DATEFORMAT DMY;insert into DETNEW..ContasAReceber(NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,DataVencimento, ValorTotal,Desconto,ValorLiquido,Status,NumParc,CentroCusto,Compensada,NumeroDuplicata,ChaveNfe) values(" + NumLanc.ToString() + "," + NumLoja.ToString() + ",0,'" + DataFp.ToString("dd/MM/yyyy hh:mm:ss") + "','" + DataFp.AddDays((x + 1) * prazo).ToString("dd/MM/yyyy 00:00:00") + "', " + Geral.Geral.FormatarPrecoSQL(ValorParcela) + "," + Geral.Geral.FormatarPrecoSQL(valorTaxa) + "," + Geral.Geral.FormatarPrecoSQL(ValorParcela - valorTaxa) + ",'A'," + (x + 1).ToString() + "," + CodFpAnt.ToString() + ",0,@Nsu,'" + NroCupom.ToString() + "') ", eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);
                }
            }
        }
        /// <summary>
        /// Moves payments of one sale from one form code to another and rebuilds the receivables.
        /// Unlike DeletaFPagamento, it changes every matching row, not just one. Both the fiscal
        /// and the log update run whatever the terminal name, and each changes only rows that match
        /// in its own table. Receivables of the old form are deleted before new ones are built from
        /// the new form's prazo and fee. A change between two card forms therefore replaces the
        /// installments instead of adding to them.
        /// </summary>
        public static void AlterarFPagamento(int NumLoja, long NroCupom, int CodFpAnt, double Valor, int CodFpNovo, string NSU, int NumParc, DateTime DataFp, string NroEcf) {
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            db.AddParametros("@Nsu", NSU);
            db.AddParametros("@NroEcf", NroEcf);
            // Matches on store, old code, sale, terminal and the value as "F" text with any comma
            // turned into a dot, such as '12.50'. The new NSU overwrites the old one on each
            // changed row.
            db.ExecuteNonQuery("UPDATE CAIXA..CupomFormaPagto Set CodFPagto_cfp =" + CodFpNovo.ToString() + ",NSU_cfp=@Nsu WHere CodEmpresa_cfp =" + NumLoja.ToString() + " AND CodFPagto_cfp=" + CodFpAnt.ToString() + " AND NroCupom_cfp=" + NroCupom.ToString() + " and NroEcf_cfp = @NroEcf AND Valor_Cfp ='" + Valor.ToString("F").Replace(",", ".") + "'", eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);
            // Log update: the new code is encrypted as quoted text into Col1_Lcf. Rows are found
            // by decrypting and casting the code and value. No NSU is written on this side.
            db.ExecuteNonQuery(("UPDATE CAIXA..LogCaixaSoldaren Set Col1_Lcf = ENCRYPTBYPASSPHRASE(@senhaSoldaren,'" + CodFpNovo.ToString() + "') WHere CodEmpresa_Lcf =" + NumLoja.ToString() + " AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int)=" + CodFpAnt.ToString() + " AND Numero_Lcf=" + NroCupom.ToString() + " and NroTerminal_lcf = @NroEcf AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2)) ='" + Valor.ToString("F").Replace(",", ".") + "'").Replace("@senhaSoldaren", Geral.Geral.GetSenha(cChaveSenha)), eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);

            // The descriptions of both forms decide which receivable steps run; an unknown code
            // gives an empty string, so its step is skipped.
            String strNovaForma = Convert.ToString(db.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpNovo.ToString(), false, System.Data.CommandType.Text));
            String strAntigaForma = Convert.ToString(db.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpAnt.ToString(), false, System.Data.CommandType.Text));

            // Prazo and fee come from the new form, since only the new receivables are built from
            // them; if a lookup fails, the defaults of 1 day and no fee stay.
            int prazo = 1;
            double taxa = 0;
            try {
                prazo = Convert.ToInt32(db.ExecuteScalar("Select Prazo_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpNovo.ToString(), false, System.Data.CommandType.Text));
                taxa = Convert.ToDouble("0.00" + db.ExecuteScalar("Select Taxa_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpNovo.ToString(), false, System.Data.CommandType.Text));
            } catch (Exception) {

            }

            // Deletes all receivables of the old form on this sale, matched by ChaveNfe and
            // CentroCusto as the insert paths write them.
            if (strAntigaForma.Contains("CARTAO") || strAntigaForma.Contains("CHEQU")) {
                db.ExecuteNonQuery("DELETE FROM DETNEW..ContasAReceber Where CodEmpresa =" + NumLoja.ToString() + " AND ChaveNfe='" + NroCupom.ToString() + "' AND CentroCusto =" + CodFpAnt.ToString(), eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);
            }
            if (strNovaForma.Contains("CARTAO") || strNovaForma.Contains("CHEQU")) {
                // Here any count of 0 or below becomes 1, so at least one installment is written.
                NumParc = (NumParc > 0) ? NumParc : 1;
                // Same rounding as in IncluirFPagamento: 100.00 over 3 gives three installments of
                // 33.33.
                Double ValorParcela = Convert.ToDouble((Valor / NumParc).ToString("F"));
                Double valorTaxa = Convert.ToDouble((ValorParcela * (taxa / 100)).ToString("F"));
                for (int x = 0; (x < NumParc); x++) {
                    // The next NumeroLanc for the store, read before each insert so each
                    // installment gets its own number.
                    int NumLanc = Convert.ToInt32("0" + db.ExecuteScalar(string.Format("(select COALESCE(MAX(numerolanc),0)+1 from DETNEW..ContasAReceber where CodEmpresa = {0})", NumLoja), false, System.Data.CommandType.Text));

                    // The same receivable row as IncluirFPagamento writes, but CentroCusto now
                    // holds the new form code, so a later change or delete finds it under that
                    // code.
                    db.ExecuteNonQuery("SET DATEFORMAT DMY;insert into DETNEW..ContasAReceber(NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,DataVencimento, ValorTotal,Desconto,ValorLiquido,Status,NumParc,CentroCusto,Compensada,NumeroDuplicata,ChaveNfe) values(" + NumLanc.ToString() + "," + NumLoja.ToString() + ",0,'" + DataFp.ToString("dd/MM/yyyy hh:mm:ss") + "','" + DataFp.AddDays((x + 1) * prazo).ToString("dd/MM/yyyy 00:00:00") + "', " + Geral.Geral.FormatarPrecoSQL(ValorParcela) + "," + Geral.Geral.FormatarPrecoSQL(valorTaxa) + "," + Geral.Geral.FormatarPrecoSQL(ValorParcela - valorTaxa) + ",'A'," + (x + 1).ToString() + "," + CodFpNovo.ToString() + ",0,@Nsu,'" + NroCupom.ToString() + "') ", eTipoReplicacao.Enviar, null, true, System.Data.CommandType.Text);
                }
            }
        }
        /// <summary>
        /// Returns Prevenda_cf from the first cupomfiscal row found for the store and sale number,
        /// on any terminal. When several terminals use the same number, TOP 1 without ORDER BY
        /// picks one of them. No row, or a NULL value, returns 0.
        /// </summary>
        public static long ConsultaNumPrevenda(int numLoja, long numCupom) {
            var dt = db.GetDataTable(DbHelper.CriarComando(String.Format("SELECT TOP 1 Prevenda_cf FROM Caixa..CupomFiscal WHERE CodEmpresa_cf = {0} AND NroCupom_cf = {1} ", numLoja, numCupom), 120, CommandType.Text), false);
            if (dt.Rows.Count > 0) {
                object val = dt.Rows[0][0];
                // A DBNull cell is mapped to 0 here, because Convert.ToInt64 throws
                // InvalidCastException on DBNull.
                if (val == null || val == DBNull.Value) return Convert.ToInt64(0);
                return Convert.ToInt64(val);
            }
            return 0L;
        }
    }
}
