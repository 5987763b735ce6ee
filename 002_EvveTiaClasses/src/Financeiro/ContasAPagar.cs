/*
 * Reads and writes accounts-payable entries that come from two tables: ContasAPagar rows (Tipo 0)
 * and grouped nfentradaboletoitens rows (Tipo 1), merged by UNION queries into one list of
 * ContasAPagar objects. Save and delete calls branch on Tipo: Tipo 0 goes through the object
 * mapper against ContasAPagar, and any other Tipo is converted to NfEntradaBoletoItens and handled
 * there. GerarArqPagamento picks a generator by bank number. Each generator writes a fixed-width
 * payment file (file header, up to two lots, file trailer) and then calls AlterarStatus, which
 * turns Tipo 1 entries into new ContasAPagar rows before updating statuses. CalcularCodigoBarra
 * and CalcularLinhaDig move digits between a 47-digit line and a 44-digit code, and the first
 * feeds each detail record.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Compras;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using DalviZa;
using DalviZa.Db;
using DalviZa.Util;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace EvveTia.Classes.Financeiro
{
    /// <summary>
    /// Instances are filled both from ContasAPagar rows and from nfentradaboletoitens rows; Tipo,
    /// set by each query, records which table an object came from and steers every save and delete
    /// below.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ContasAPagar : Contas
    {
        //Campos 
        [Coluna(NAO_MAPEADA = true)] public string CnpjCpf { get; set; }
        [Coluna(NAO_MAPEADA = true)] public int CodigoContaFornecedor { get; set; }
        /// <summary>
        /// Returned by every Buscar overload and written by AlterarStatus on the entries it
        /// converts from boleto items.
        /// </summary>
        public string Obs { get; set; }
        [Coluna(NAO_MAPEADA = true)] public int Segmento { get; set; }

        /// <summary>
        /// Lists entries of the current store (GerenciadorStatico.NumeroLoja) due between the two
        /// dates, merging ContasAPagar rows with boleto items not in status B. Boleto items are
        /// grouped by company, person, dates, bar code, amounts, cost center, installment, status
        /// and Obs, with MAX over document, launch number and key, so item rows sharing those
        /// values come back as one entry.
        /// </summary>
        public static List<ContasAPagar> Buscar(DateTime DataIni, DateTime DataFim)
        {
            DbHelper BD = new DbHelper();
            // Result columns take their names from the first SELECT, so the boleto half's NumLanc,
            // CodPessoa, CodBarra and Vencimento fill NumeroLanc, CodFornecedor, NumeroDuplicata
            // and DataVencimento. In that half F and A become A, C stays C, anything else becomes
            // B, and ValorLiq is Valor minus Desconto plus Multa. SET DATEFORMAT DMY makes the
            // server read the day-first date strings.
            IDbCommand Cmd = DbHelper.CriarComando(@"SET DATEFORMAT DMY;SELECT Result.*,(SELECT TOP 1 Nome FROM DETNEW..Pessoa Where CodPessoa = Result.CodFornecedor) as NomeFornecedor FROM (select NumDocumento,NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,ChaveNFE,NumeroDuplicata,DataVencimento,ValorTotal,Desconto,Acrescimos,ValorLiquido,Status,TipoNota,CentroCusto,0 as Tipo,NumParc,Obs from ContasAPagar " +
                                                              @" Where CodEmpresa = @CodLoja AND DataVencimento between @DataInicial AND  @DataFinal " +
                                                              @" UNION " +
                                                              @" select MAX(NumDocumento),MAX(NumLanc) as NumLanc,CodEmpresa,CodPessoa,DataEmissao,MAX(ChaveNFE) as ChaveNfe,CodBarra,Vencimento,Valor,Desconto,Multa,(valor -Desconto + multa) as ValorLiq,CASE WHEN Status in('F','A') THEN 'A' ELSE CASE WHEN Status ='C' THEN 'C' ELSE 'B' END END as Status,0,CentroCusto,1 as Tipo,NumParcela,Obs from nfentradaboletoitens " +
                                                              @" Where CodEmpresa = @CodLoja AND Vencimento between @DataInicial  AND  @DataFinal AND Status <>'B' " +
                                                              @" group by CodEmpresa,CodPessoa,DataEmissao,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NUmParcela,Status,Obs  ) AS Result ", 120);
            Cmd.AddParametros("@CodLoja", GerenciadorStatico.NumeroLoja);
            // The start is pinned to midnight and the end to 23:59:59 so the whole last day is
            // included; an entry due late on the end day still matches.
            Cmd.AddParametros("@DataInicial", DataIni.ToString("dd/MM/yyyy 00:00:00"));
            Cmd.AddParametros("@DataFinal", DataFim.ToString("dd/MM/yyyy 23:59:59"));
            return BD.GetListaObjetos<ContasAPagar>(Cmd);

        }

        /// <summary>
        /// Lists paid (status B) entries whose DataLancamento falls in the range, from both tables,
        /// restricted to one bank account when idContaBancaria is positive and to any entry that
        /// has an account when it is zero or negative.
        /// </summary>
        public static List<ContasAPagar> BuscarBaixadasPorContaBancaria(DateTime dataInicial, DateTime dataFim, int idContaBancaria)
        {
            DbHelper BD = new DbHelper();

            string parametroContaBancaria = string.Empty;
            // With idContaBancaria 7 both halves gain AND IdContaBancaria = @idConta; with 0 they
            // gain IdContaBancaria IS NOT NULL instead.
            if (idContaBancaria > 0)
            {
                parametroContaBancaria = " AND IdContaBancaria = @idConta ";
            }
            else
            {
                parametroContaBancaria = " AND IdContaBancaria IS NOT NULL ";
            }

            // Fewer columns are read than in the Buscar overloads, and both halves report Tipo 0.
            // Since only status B rows pass the filter, the CASE in the boleto half always yields
            // B.
            IDbCommand Cmd = DbHelper.CriarComando(@"SET DATEFORMAT DMY;
                    SELECT NumeroLanc, DataLancamento, DataVencimento, ValorTotal, Status, CentroCusto, 0 as Tipo
                    FROM ContasAPagar  
                    WHERE CodEmpresa = @CodLoja 
                        AND DataLancamento BETWEEN @DataInicial AND  @DataFinal
                        AND Status = 'B'
                        " + parametroContaBancaria
                        + @"
                    UNION  SELECT MAX(NumLanc) AS NumLanc, DataEmissao, Vencimento, Valor,
                    CASE WHEN Status in ('F', 'A') THEN 'A' ELSE CASE WHEN Status = 'C' THEN 'C' ELSE 'B' END END as Status, CentroCusto, 0 as Tipo
                    FROM nfentradaboletoitens
                    WHERE CodEmpresa = @CodLoja 
                        AND DataLancamento BETWEEN @DataInicial AND @DataFinal
                        AND Status = 'B'
                        " + parametroContaBancaria
                        + @"
                        GROUP BY DataEmissao, Vencimento, Valor, CentroCusto, Status ", 120);

            Cmd.AddParametros("@CodLoja", GerenciadorStatico.NumeroLoja);
            Cmd.AddParametros("@DataInicial", dataInicial.ToString("dd/MM/yyyy 00:00:00"));
            Cmd.AddParametros("@DataFinal", dataFim.ToString("dd/MM/yyyy 23:59:59"));
            // @idConta is added even when the IS NOT NULL branch leaves it unreferenced in the
            // text.
            Cmd.AddParametros("@idConta", idContaBancaria);

            return BD.GetListaObjetos<ContasAPagar>(Cmd);

        }

        /// <summary>
        /// Busca as contas pela Chave NFE
        /// </summary>
        /// <param name="chave"></param>
        /// <returns></returns>
        public static List<ContasAPagar> Buscar(string chave)
        {
            var dll = new DataBaseHelper();
            dll.LimparParametros();
            dll.AddParametros("@CodLoja", GerenciadorStatico.NumeroLoja);
            dll.AddParametros("@Chave", chave);
            // Same merged query as the date-range overload with the date filter replaced by key
            // equality in both halves; an entry whose boleto items are all in status B returns
            // only if a ContasAPagar row carries the same key.
            return Gerenciador.ListT<ContasAPagar>(CommandSql.Select(@"SET DATEFORMAT DMY;SELECT Result.*,(SELECT TOP 1 Nome FROM DETNEW..Pessoa Where CodPessoa = Result.CodFornecedor) as NomeFornecedor FROM (select NumDocumento,NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,ChaveNFE,NumeroDuplicata,DataVencimento,ValorTotal,Desconto,Acrescimos,ValorLiquido,Status,TipoNota,CentroCusto,0 as Tipo,NumParc,Obs from ContasAPagar " +
                                           " Where CodEmpresa = @CodLoja AND ChaveNfe = @Chave " +
                                            " UNION " +
                                            @" select MAX(NumDocumento),MAX(NumLanc) as NumLanc,CodEmpresa,CodPessoa,DataEmissao,MAX(ChaveNFE) as ChaveNfe,CodBarra,Vencimento,Valor,Desconto,Multa,(valor -Desconto + multa) as ValorLiq,CASE WHEN Status in('F','A') THEN 'A' ELSE CASE WHEN Status ='C' THEN 'C' ELSE 'B' END END as Status,0,CentroCusto,1 as Tipo,NumParcela,Obs from nfentradaboletoitens " +
                                            " Where CodEmpresa = @CodLoja AND ChaveNFE = @Chave AND Status <>'B' " +
                                            @" group by CodEmpresa,CodPessoa,DataEmissao,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NUmParcela,Status,Obs  ) AS Result " + 
                                            " "));
        }

        /// <summary>
        /// Same merged query with no date or key filter: every ContasAPagar row of the current
        /// store plus every grouped boleto item not in status B, with no row limit.
        /// </summary>
        public static List<ContasAPagar> Buscar()
        {
            DbHelper BD = new DbHelper();
            IDbCommand Cmd = DbHelper.CriarComando(@"SET DATEFORMAT DMY;SELECT Result.*,(SELECT TOP 1 Nome FROM DETNEW..Pessoa Where CodPessoa = Result.CodFornecedor) as NomeFornecedor FROM (select NumDocumento,NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,ChaveNFE,NumeroDuplicata,DataVencimento,ValorTotal,Desconto,Acrescimos,ValorLiquido,Status,TipoNota,CentroCusto,0 as Tipo,NumParc,Obs from ContasAPagar " +
                                                  @" Where CodEmpresa = @CodLoja " +
                                                  @" UNION " +
                                                  @" select MAX(NumDocumento),MAX(NumLanc) as NumLanc,CodEmpresa,CodPessoa,DataEmissao,MAX(ChaveNFE) as ChaveNfe,CodBarra,Vencimento,Valor,Desconto,Multa,(valor -Desconto + multa) as ValorLiq,CASE WHEN Status in('F','A') THEN 'A' ELSE CASE WHEN Status ='C' THEN 'C' ELSE 'B' END END as Status,0,CentroCusto,1 as Tipo,NumParcela,Obs from nfentradaboletoitens " +
                                                  @" Where CodEmpresa = @CodLoja AND Status <>'B' " +
                                                  @" group by CodEmpresa,CodPessoa,DataEmissao,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NUmParcela,Status,Obs  ) AS Result  ", 120);
            Cmd.AddParametros("@CodLoja", GerenciadorStatico.NumeroLoja);
            return BD.GetListaObjetos<ContasAPagar>(Cmd);
        }

        /// <summary>
        /// DataRef picks the date column by substring, checked case-insensitively in the order
        /// VENC, LAN, EMI, so a value containing both VENC and LAN takes the first match; anything
        /// else throws ArgumentException.
        /// </summary>
        public static List<ContasAPagar> Buscar(int NumLoja, DateTime DataIni, DateTime DataFim, string DataRef)
        {
            string Campo = "";
            if (DataRef.ToUpper().Contains("VENC"))
            {
                // Campo names the column for the ContasAPagar half and DataRef is overwritten with
                // the column for the boleto half; for EMI these differ, DataLancamento on one side
                // and DataEmissao on the other.
                Campo = "DataVencimento";
                DataRef = "Vencimento";
            }
            else if (DataRef.ToUpper().Contains("LAN"))
            {
                Campo = "DataLancamento";
                DataRef = "DataLancamento";
            }
            else if (DataRef.ToUpper().Contains("EMI"))
            {
                Campo = "DataLancamento";
                DataRef = "DataEmissao";
            }
            else
                throw new ArgumentException("Data de referência inválida.", nameof(DataRef));

            // Store 100 becomes 0, and any NumLoja that is not positive drops the CodEmpresa
            // filter, so 100 lists entries of every company.
            if (NumLoja == 100)
                NumLoja = 0;


            // Store number, column names and dates are written into the SQL text as literals,
            // dates as day-first strings read under SET DATEFORMAT DMY. The boleto half reports
            // MAX(COALESCE(DataLancamento, DataEmissao)) as DataLancamento and leaves DataEmissao
            // out of GROUP BY, so items differing only in those dates merge into one entry.
            return EvveTia.Classes.AcessoDados.Gerenciador.ListT<ContasAPagar>(EvveTia.Classes.AcessoDados.CommandSql.Select(@"SET DATEFORMAT DMY;SELECT Result.*,(SELECT TOP 1 Nome FROM DETNEW..Pessoa Where CodPessoa = Result.CodFornecedor) as NomeFornecedor FROM (select NumDocumento,NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,ChaveNFE,NumeroDuplicata,DataVencimento,ValorTotal,Desconto,Acrescimos,ValorLiquido,Status,TipoNota,CentroCusto,0 as Tipo,NumParc,Obs from ContasAPagar " +
                                                 @" Where " + (NumLoja > 0 ? " CodEmpresa =" + NumLoja.ToString() + " AND " : "") + Campo + " between '" + DataIni.ToString("dd/MM/yyyy 00:00:00") + "' AND  '" + DataFim.ToString("dd/MM/yyyy 23:59:59") + "' " +
                                                 @" UNION " +
                                                 @" select MAX(NumDocumento),MAX(NumLanc) as NumLanc,CodEmpresa,CodPessoa,MAX(COALESCE( DataLancamento,DataEmissao)) as DataLancamento ,MAX(ChaveNFE) as ChaveNfe,CodBarra,Vencimento,Valor,Desconto,Multa,(valor -Desconto + multa) as ValorLiq,CASE WHEN Status in('F','A') THEN 'A' ELSE CASE WHEN Status ='C' THEN 'C' ELSE 'B' END END as Status,0,CentroCusto,1 as Tipo,NumParcela,Obs from nfentradaboletoitens " +
                                                 @" Where " + (NumLoja > 0 ? " CodEmpresa =" + NumLoja.ToString() + " AND " : "") + DataRef + " between '" + DataIni.ToString("dd/MM/yyyy 00:00:00") + "' AND  '" + DataFim.ToString("dd/MM/yyyy 23:59:59") + "' AND Status <>'B' " +
                                                 @" group by CodEmpresa,CodPessoa,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NUmParcela,Status,Obs  ) AS Result " + " "));
        }

        /// <summary>
        /// Tipo 0 entries are inserted when NumeroLanc is 0 and updated otherwise; any other Tipo
        /// is converted to NfEntradaBoletoItens and passed to UpdateBoleto, never inserted. The
        /// return is the new number after an insert and the unchanged NumeroLanc otherwise.
        /// </summary>
        public static long GravarConta(ContasAPagar Cont)
        {

            if (Cont.Tipo == 0)
            {
                DbHelper BD = new DbHelper();
                if (Cont.NumeroLanc == 0)
                {
                    // Numbering is per company: the highest NumeroLanc of the same CodEmpresa plus
                    // one, so with a highest of 41 the entry gets 42 and a company with no rows
                    // gets 1. The number is read in a separate statement before the insert.
                    Cont.NumeroLanc = Convert.ToInt64(EvveTia.Classes.AcessoDados.DAL.ExecuteScalar(EvveTia.Classes.AcessoDados.CommandSql.Select("SELECT COALESCE(MAX(NumeroLanc),0)+1 from DETNEW..ContasAPagar where CodEmpresa =" + Cont.CodEmpresa.ToString())));
                    BD.ExecuteNonQueryObjeto(Cont, eTipoPersistencia.Insert, eTipoReplicacao.Master);
                }
                else
                {
                    BD.ExecuteNonQueryObjeto(Cont, eTipoPersistencia.Update, eTipoReplicacao.Master);
                }
            }
            else
            {
                NfEntradaBoletoItens boleto = NfEntradaBoletoItens.Convert(Cont);
                NfEntradaBoletoItens.UpdateBoleto(boleto);
            }
            return Cont.NumeroLanc;
        }

        /// <summary>
        /// Always allocates a fresh per-company number, overwriting any NumeroLanc already on the
        /// object, and inserts into ContasAPagar without looking at Tipo.
        /// </summary>
        private static long Inserir(ContasAPagar conta)
        {
            var dll = new DbHelper();
            conta.NumeroLanc = Extension.ToInt64(dll.ExecuteScalar(DbHelper.CriarComando($"SELECT COALESCE(MAX(NumeroLanc), 0) + 1 from DETNEW..ContasAPagar where CodEmpresa = {conta.CodEmpresa}"), false));
            dll.ExecuteNonQueryObjeto(conta, eTipoPersistencia.Insert, eTipoReplicacao.Master);
            return conta.NumeroLanc;
        }

        private static long Editar(ContasAPagar conta)
        {
            // NumeroLanc 0 means the entry has no row yet, so it is inserted rather than updated.
            if (conta.NumeroLanc == 0)
                return Inserir(conta);
            DbHelper BD = new DbHelper();
            BD.ExecuteNonQueryObjeto(conta, eTipoPersistencia.Update, eTipoReplicacao.Master);
            return conta.NumeroLanc;
        }

        /// <summary>
        /// Same branching as ExcluirConta but returns NumeroLanc so Salvar yields a number for
        /// every operation; deletes use eTipoReplicacao.MasterNetwork while inserts and updates
        /// here use Master.
        /// </summary>
        private static long Deletar(ContasAPagar conta)
        {

            if (conta.Tipo == 0)
            {
                DbHelper BD = new DbHelper();
                BD.ExecuteNonQueryObjeto(conta, eTipoPersistencia.Delete, eTipoReplicacao.MasterNetwork);
                return conta.NumeroLanc;

            }
            else
            {
                NfEntradaBoletoItens boleto = NfEntradaBoletoItens.Convert(conta);
                NfEntradaBoletoItens.DeleteBoleto(boleto);
                return conta.NumeroLanc;
            }
        }

        /// <summary>
        /// Tipo 0 deletes the mapped ContasAPagar row; any other Tipo deletes the boleto converted
        /// from the entry.
        /// </summary>
        public static void ExcluirConta(ContasAPagar Cont)
        {
            if (Cont.Tipo == 0)
            {
                DbHelper BD = new DbHelper();
                BD.ExecuteNonQueryObjeto(Cont, eTipoPersistencia.Delete, eTipoReplicacao.MasterNetwork);
            }
            else
            {
                NfEntradaBoletoItens boleto = NfEntradaBoletoItens.Convert(Cont);
                NfEntradaBoletoItens.DeleteBoleto(boleto);
            }

        }

        /// <summary>
        /// Delete goes through Deletar and honours Tipo; Insert goes straight to Inserir, which
        /// ignores Tipo; every other value, Update included, goes to Editar, which also ignores
        /// Tipo and inserts when NumeroLanc is 0.
        /// </summary>
        public static long Salvar(ContasAPagar conta, eTipoPersistencia persistencia)
        {
            if (persistencia == eTipoPersistencia.Delete)
                return Deletar(conta);

            if (persistencia == eTipoPersistencia.Insert)
                return Inserir(conta);
            return Editar(conta);

        }

        /// <summary>
        /// Generic layout, used by GerarArqPagamento for banks other than 104 and 341. Each record
        /// is assembled in Linha, written, then cleared, so the builder holds one record at a time;
        /// after the file trailer every given title is marked through AlterarStatus with status P.
        /// </summary>
        private static void GerarArqFrebraban(EmpresaNf Empresa, List<ContasAPagar> Titulos, DadosBancarios Banco)
        {
            int Seq = 0;
            int LotesGravados = 0;
            Pessoa Fornecedor = new Pessoa();
            List<ContasAPagar> TituloBkp = new List<ContasAPagar>();
            // The full set is kept because Titulos is reassigned below to each lot's subset; the
            // trailer counts and AlterarStatus use this copy.
            TituloBkp.AddRange(Titulos);
            StringBuilder Linha = new StringBuilder();
            // The file name holds only the store number plus day and month, so a second file for
            // the same store on the same day replaces the first.
            StreamWriter SW = new StreamWriter(@"C:\SOLDAREN\CPG" + Geral.Geral.NumeroLoja.ToString() + DateTime.Now.ToString("ddMM") + ".txt");
            //Header Arquivo			
            string Servico = "";
            // Only bank 399 gets a service name in the file header; for other banks those 20
            // positions stay blank.
            if (Banco.NumBanco == 399)
                Servico = "CPGY2K";
            // Find returns null when the company's bank list has no CodEnum equal to the bank
            // number, and reading Descricao then throws after the file is created but before any
            // record is written.
            string Banco_Descricao = DadosBancarios.BuscarBanco(Empresa.CodEmpresa).Find(i => i.CodEnum == Banco.NumBanco.ToString()).Descricao;
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "00000");
            Linha.Append("         ");
            Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + Function.FormatString(Banco.ConvenioPag, 20, 0) + Function.FormatNumeric(Banco.NumAgencia, 5) + Function.FormatString(Banco.DVAgencia, 1, 0) + Function.FormatNumeric(Banco.NumConta, 12) + Function.FormatString(Banco.DVConta, 1, 0) + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0) + Function.FormatString(Banco_Descricao, 30, 0));
            // The sequence field takes Seq, which stays 0 throughout this generator.
            Linha.Append(Function.FormatString("", 10, 0) + "1" + DateTime.Now.ToString("ddMMyyyyHHmmss") + Function.FormatNumeric(Seq, 6) + "084");
            Linha.Append("00000" + Function.FormatString(Servico, 20, 0) + Function.FormatString("", 49, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            //TRANSFERENCIA E COBRANÇA DIFERENTE
            for (int Lote = 0; Lote < 2; Lote++)
            {
                // Lot 0 gathers titles whose NumeroDuplicata begins with the paying bank's own
                // three-digit number and lot 1 the rest; Reg becomes 30 or 31 for the lot header.
                // With bank 399, a title starting 399 lands in lot 0 and one starting 001 in lot
                // 1. Every NumeroDuplicata must start with three digits, or Substring or
                // Convert.ToInt32 throws.
                int Reg = 30 + Lote;
                if (Lote == 0)
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) == Banco.NumBanco);
                else
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) != Banco.NumBanco);
                // An empty lot writes no records and is not counted in LotesGravados.
                if (Titulos.Count > 0)
                {
                    //Header Lote
                    LotesGravados++;
                    // The lot number in each record is Lote + 1, so when lot 0 is empty the only
                    // lot written is numbered 2.
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + (Lote + 1).ToString() + "1");
                    Linha.Append("C01" + Function.FormatNumeric(Reg, 2) + "030");
                    Linha.Append(" ");
                    Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + Function.FormatString(Banco.ConvenioPag, 20, 0) + Function.FormatNumeric(Banco.NumAgencia, 5) + Function.FormatString(Banco.DVAgencia, 1, 0) + Function.FormatNumeric(Banco.NumConta, 12) + Function.FormatString(Banco.DVConta, 1, 0) + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0));
                    Linha.Append(Function.FormatString(DateTime.Now.ToString("ddMMyyyy"), 40, 0));
                    // Prefixing "0" lets an empty or digit-free CEP parse as 0 instead of
                    // throwing; the value takes five positions followed by three blanks, then UF.
                    Linha.Append(Function.FormatString(Empresa.Endereco, 30, 0) + Function.FormatNumeric(Empresa.NumCasa, 5) + Function.FormatString("", 15, 0) + Function.FormatString(Empresa.NomeCidade, 20, 0) + Function.FormatNumeric(Convert.ToInt32("0" + Function.LimparCaracteres(Empresa.CEP)), 5) + "   " + Empresa.UF + Function.FormatString("", 8, 0) + Function.FormatString("", 10, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                    for (int a = 0; a < Titulos.Count; a++)
                    {
                        // The supplier is looked up once per title by CodFornecedor to fill the
                        // payee name field.
                        Fornecedor = Pessoa.Buscar(Titulos[a].CodFornecedor);
                        //Segmento J
                        Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + (Lote + 1).ToString() + "3");
                        // The record sequence is the loop index, so the first detail of each lot
                        // carries 00000.
                        Linha.Append(Function.FormatNumeric(a, 5) + "J000");
                        // CalcularCodigoBarra turns the title's NumeroDuplicata into the 44-digit
                        // code for this field.
                        Linha.Append(Function.FormatNumeric(CalcularCodigoBarra(Titulos[a].NumeroDuplicata), 44) + Function.FormatString(Fornecedor.Nome, 30, 0) + Titulos[a].DataVencimento.ToString("ddMMyyyy"));
                        Linha.Append(Function.FormatNumeric(Titulos[a].ValorTotal.ToString("F"), 15) + Function.FormatNumeric(Titulos[a].Desconto.ToString("F"), 15) + Function.FormatNumeric(Titulos[a].Acrescimos.ToString("F"), 15));
                        // NumeroLanc goes into a 20-position text field, followed by blanks and
                        // the fixed code 09.
                        Linha.Append(DateTime.Now.ToString("ddMMyyyy") + Function.FormatNumeric(Titulos[a].ValorLiquido.ToString("F"), 15) + Function.FormatNumeric(100000, 15) + Function.FormatString(Titulos[a].NumeroLanc.ToString(), 20, 0) + Function.FormatString("", 20, 0) + "09" + Function.FormatString("", 16, 0));
                        SW.WriteLine(Linha.ToString());
                        Linha.Remove(0, Linha.Length);
                    }
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + (Lote + 1).ToString() + "5");
                    Linha.Append(Function.FormatString("", 9, 0));
                    // The record count is details plus lot header and lot trailer, so a lot of
                    // three titles gives 000005; the amount is the sum of ValorLiquido formatted
                    // with two decimals.
                    Linha.Append(Function.FormatNumeric(Titulos.Count + 2, 6) + Function.FormatNumeric(Titulos.Sum(i => i.ValorLiquido).ToString("F"), 18) + Function.FormatNumeric(Titulos.Count, 13) + "00000" + Function.FormatNumeric(0, 6) + Function.FormatString("", 175, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                }
            }
            //Trailer Arquivo
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "99999");
            Linha.Append(Function.FormatString("", 9, 0));
            int TotalTitu = 0;
            if (Banco.NumBanco == 399)
                TotalTitu = TituloBkp.Count;
            // The file trailer counts one record per slip, two per lot written (header and
            // trailer), plus file header and file trailer. Only bank
            // 399 fills the slip count field; everyone else gets zero.
            Linha.Append(Function.FormatNumeric(LotesGravados, 6) + Function.FormatNumeric(TituloBkp.Count + (LotesGravados * 2) + 2, 6) + Function.FormatNumeric(TotalTitu, 6) + Function.FormatString("", 205, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            SW.Close();
            // Statuses change only after the file is closed; Tipo 1 titles become new ContasAPagar
            // rows during this call.
            AlterarStatus(TituloBkp, "P", null);

        }

        /// <summary>
        /// Layout chosen for bank 104. Lots split as in GerarArqFrebraban, but they are numbered by
        /// LoteFolha, which counts only lots actually written, detail sequences start at 1, and the
        /// file header carries a running file number kept in configuration W_ARQGERADOCAIXA.
        /// </summary>
        private static void GerarArqFrebraban050(EmpresaNf Empresa, List<ContasAPagar> Titulos, DadosBancarios Banco)
        {
            
            byte LoteFolha = 0;
            Pessoa Fornecedor = new Pessoa();
            List<ContasAPagar> TituloBkp = new List<ContasAPagar>();
            TituloBkp.AddRange(Titulos);
            StringBuilder Linha = new StringBuilder();
            StreamWriter SW = new StreamWriter(@"C:\SOLDAREN\CPG" + Geral.Geral.NumeroLoja.ToString() + DateTime.Now.ToString("ddMM") + ".txt");
            //Header Arquivo			
            string Servico = "";
            if (Banco.NumBanco == 399)
                Servico = "CPGY2K";

            // servicoCef combines the first six positions of ConvenioPag with fixed text and takes
            // the place of the 20-position convenio field of the generic header.
            string servicoCef = Function.FormatString(Banco.ConvenioPag, 6, 0) + "00P    0000   ";

            // The file sequence number is the stored configuration value plus one, so an empty or
            // zero value becomes 1. The number used is stored back after the file is closed.
            int NumArqGerado = Convert.ToInt32("0" + ConfiguracaoGeral.W_ARQGERADOCAIXA) + 1;
            if (NumArqGerado == 0)
                NumArqGerado = 1;
            string Banco_Descricao = DadosBancarios.BuscarBanco(Empresa.CodEmpresa).Find(i => i.CodEnum == Banco.NumBanco.ToString()).Descricao;
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "00000");
            Linha.Append("         ");
            Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + servicoCef + Function.FormatNumeric(Banco.NumAgencia, 5) + Function.FormatString(Banco.DVAgencia, 1, 0) + Function.FormatNumeric(Banco.NumConta, 12) + Function.FormatString(Banco.DVConta, 1, 0) + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0) + Function.FormatString(Banco_Descricao, 30, 0));
            // With a stored value of 12 this header carries 000013, and 13 is what gets saved
            // afterwards.
            Linha.Append(Function.FormatString("", 10, 0) + "1" + DateTime.Now.ToString("ddMMyyyyHHmmss") + Function.FormatNumeric(NumArqGerado, 6) + "080");
            Linha.Append("01600" + Function.FormatString(Servico, 20, 0) + Function.FormatString("", 34, 0) + "000  " + Function.FormatString("", 10, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            //TRANSFERENCIA E COBRANÇA DIFERENTE
            for (int Lote = 0; Lote < 2; Lote++)
            {
                int Reg = 30 + Lote;
                if (Lote == 0)
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) == Banco.NumBanco);
                else
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) != Banco.NumBanco);
                if (Titulos.Count > 0)
                {
                    // LoteFolha rises before the header is written, so the first lot written is 1
                    // even when lot 0 was empty.
                    LoteFolha++;
                    //Header Lote
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "1");
                    Linha.Append("C20" + Function.FormatNumeric(Reg, 2) + "041");
                    Linha.Append(" ");
                    Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + Function.FormatString(Banco.ConvenioPag, 6, 0) + "00000000      " + Function.FormatNumeric(Banco.NumAgencia, 5) + Function.FormatString(Banco.DVAgencia, 1, 0) + Function.FormatNumeric(Banco.NumConta, 12) + Function.FormatString(Banco.DVConta, 1, 0) + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0));
                    Linha.Append(Function.FormatString(DateTime.Now.ToString("ddMMyyyy"), 40, 0));
                    // Here the CEP takes eight positions followed directly by UF.
                    Linha.Append(Function.FormatString(Empresa.Endereco, 30, 0) + Function.FormatNumeric(Empresa.NumCasa, 5) + Function.FormatString("", 15, 0) + Function.FormatString(Empresa.NomeCidade, 20, 0) + Function.FormatNumeric(Convert.ToInt32("0" + Function.LimparCaracteres(Empresa.CEP)), 8) + Empresa.UF + Function.FormatString("", 8, 0) + Function.FormatString("", 10, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                    for (int a = 0; a < Titulos.Count; a++)
                    {
                        Fornecedor = Pessoa.Buscar(Titulos[a].CodFornecedor);
                        //Segmento J
                        Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "3");
                        // Detail sequence is a + 1, so records in a lot run 00001, 00002 and so
                        // on.
                        Linha.Append(Function.FormatNumeric(a + 1, 5) + "J000");
                        Linha.Append(Function.FormatNumeric(CalcularCodigoBarra(Titulos[a].NumeroDuplicata), 44) + Function.FormatString(Fornecedor.Nome, 30, 0) + Titulos[a].DataVencimento.ToString("ddMMyyyy"));
                        Linha.Append(Function.FormatNumeric(Titulos[a].ValorTotal.ToString("F"), 15) + Function.FormatNumeric(Titulos[a].Desconto.ToString("F"), 15) + Function.FormatNumeric(Titulos[a].Acrescimos.ToString("F"), 15));
                        // NumeroLanc is written as six numeric positions, followed by 34 blanks
                        // and the fixed code 09.
                        Linha.Append(DateTime.Now.ToString("ddMMyyyy") + Function.FormatNumeric(Titulos[a].ValorLiquido.ToString("F"), 15) + Function.FormatNumeric(100000, 15) + Function.FormatNumeric(Titulos[a].NumeroLanc.ToString(), 6) + Function.FormatString("", 34, 0) + "09" + Function.FormatString("", 16, 0));
                        SW.WriteLine(Linha.ToString());
                        Linha.Remove(0, Linha.Length);
                    }
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "5");
                    Linha.Append(Function.FormatString("", 9, 0));
                    // The 13-position field after the amount is written as zero here rather than
                    // the title count.
                    Linha.Append(Function.FormatNumeric(Titulos.Count + 2, 6) + Function.FormatNumeric(Titulos.Sum(i => i.ValorLiquido).ToString("F"), 18) + Function.FormatNumeric(0, 13) + "00000" + Function.FormatNumeric(0, 6) + Function.FormatString("", 175, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                }
            }
            //Trailer Arquivo
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "99999");
            Linha.Append(Function.FormatString("", 9, 0));
            int TotalTitu = 0;
            if (Banco.NumBanco == 399)
                TotalTitu = TituloBkp.Count;
            // Five titles in two written lots give 5 + 2 * 2 + 2 = 11 records; the six positions
            // after that total are zero here even for bank 399.
            Linha.Append(Function.FormatNumeric(LoteFolha, 6) + Function.FormatNumeric(TituloBkp.Count + (LoteFolha * 2) + 2, 6) + Function.FormatNumeric(0, 6) + Function.FormatString("", 205, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            SW.Close();

            // Saving happens only after the file is closed, so an exception while writing leaves
            // the stored number as it was.
            DalviZa.Db.DataBaseExtensoes.GravarConfigGeral("W_ARQGERADOCAIXA", NumArqGerado.ToString());

            AlterarStatus(TituloBkp, "P", null);

        }

        /// <summary>
        /// Variant with layout marker 080: the convenio field is blank, agency and account are each
        /// followed by a blank in place of their check digits, and trailers carry record totals and
        /// amounts but no title count.
        /// </summary>
        private static void GerarArqFrebraban080(EmpresaNf Empresa, List<ContasAPagar> Titulos, DadosBancarios Banco)
        {
            
            byte LoteFolha = 0;
            Pessoa Fornecedor = new Pessoa();
            List<ContasAPagar> TituloBkp = new List<ContasAPagar>();
            TituloBkp.AddRange(Titulos);
            StringBuilder Linha = new StringBuilder();
            StreamWriter SW = new StreamWriter(@"C:\SOLDAREN\CPG" + Geral.Geral.NumeroLoja.ToString() + DateTime.Now.ToString("ddMM") + ".txt");
            //Header Arquivo			
            string Servico = "";
            if (Banco.NumBanco == 399)
                Servico = "CPGY2K";

            int NumArqGerado = Convert.ToInt32("0" + ConfiguracaoGeral.W_ARQGERADOCAIXA);
            if (NumArqGerado == 0)
                NumArqGerado = 1;
            string Banco_Descricao = DadosBancarios.BuscarBanco(Empresa.CodEmpresa).Find(i => i.CodEnum == Banco.NumBanco.ToString()).Descricao;
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "00000");
            // Six blanks then 080 fill the nine positions that the generic header leaves blank.
            Linha.Append("      080");
            Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + Function.FormatString("", 20, 0) + Function.FormatNumeric(Banco.NumAgencia, 5) + " " + Function.FormatNumeric(Banco.NumConta, 12) + " " + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0) + Function.FormatString(Banco_Descricao, 30, 0));
            // The header ends its date and time with fourteen zeros in place of the sequence and
            // layout fields of the other generators.
            Linha.Append(Function.FormatString("", 10, 0) + "1" + DateTime.Now.ToString("ddMMyyyyHHmmss") + Function.FormatNumeric(0, 14));
            Linha.Append(Function.FormatString("", 69, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            //TRANSFERENCIA E COBRANÇA DIFERENTE
            for (int Lote = 0; Lote < 2; Lote++)
            {
                int Reg = 30 + Lote;
                if (Lote == 0)
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) == Banco.NumBanco);
                else
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) != Banco.NumBanco);
                if (Titulos.Count > 0)
                {
                    LoteFolha++;
                    //Header Lote
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "1");
                    // Lot header uses C20, the lot's Reg value and 040.
                    Linha.Append("C20" + Function.FormatNumeric(Reg, 2) + "040");
                    Linha.Append(" ");
                    Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + Function.FormatString("", 20, 0) + Function.FormatNumeric(Banco.NumAgencia, 5) + " " + Function.FormatNumeric(Banco.NumConta, 12) + " " + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0));
                    Linha.Append(Function.FormatString("", 40, 0));
                    Linha.Append(Function.FormatString(Empresa.Endereco, 30, 0) + Function.FormatNumeric(Empresa.NumCasa, 5) + Function.FormatString("", 15, 0) + Function.FormatString(Empresa.NomeCidade, 20, 0) + Function.FormatNumeric(Convert.ToInt32("0" + Function.LimparCaracteres(Empresa.CEP)), 8) + Empresa.UF + Function.FormatString("", 8, 0) + Function.FormatString("", 10, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                    for (int a = 0; a < Titulos.Count; a++)
                    {
                        Fornecedor = Pessoa.Buscar(Titulos[a].CodFornecedor);
                        //Segmento J
                        Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "3");
                        Linha.Append(Function.FormatNumeric(a + 1, 5) + "J000");
                        Linha.Append(Function.FormatNumeric(CalcularCodigoBarra(Titulos[a].NumeroDuplicata), 44) + Function.FormatString(Fornecedor.Nome, 30, 0) + Titulos[a].DataVencimento.ToString("ddMMyyyy"));
                        Linha.Append(Function.FormatNumeric(Titulos[a].ValorTotal.ToString("F"), 15) + Function.FormatNumeric(Titulos[a].Desconto.ToString("F"), 15) + Function.FormatNumeric(Titulos[a].Acrescimos.ToString("F"), 15));
                        // The detail ends with a zero 15-position field, NumeroLanc in 20 numeric
                        // positions and 38 blanks, without the fixed 09 code of the generic and
                        // 104 layouts.
                        Linha.Append(DateTime.Now.ToString("ddMMyyyy") + Function.FormatNumeric(Titulos[a].ValorLiquido.ToString("F"), 15) + Function.FormatNumeric(0, 15) + Function.FormatNumeric(Titulos[a].NumeroLanc.ToString(), 20) + Function.FormatString("", 38, 0));
                        SW.WriteLine(Linha.ToString());
                        Linha.Remove(0, Linha.Length);
                    }
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "5");
                    Linha.Append(Function.FormatString("", 9, 0));
                    // The lot trailer holds the record count, the ValorLiquido sum and eighteen
                    // zero positions.
                    Linha.Append(Function.FormatNumeric(Titulos.Count + 2, 6) + Function.FormatNumeric(Titulos.Sum(i => i.ValorLiquido).ToString("F"), 18) + Function.FormatNumeric(0, 18) + Function.FormatString("", 181, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                }
            }
            //Trailer Arquivo
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "99999");
            Linha.Append(Function.FormatString("", 9, 0));
            // Three titles in one written lot give 3 + 1 * 2 + 2 = 7 records, followed by blanks
            // only.
            Linha.Append(Function.FormatNumeric(LoteFolha, 6) + Function.FormatNumeric(TituloBkp.Count + (LoteFolha * 2) + 2, 6) + Function.FormatString("", 211, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            SW.Close();
            DalviZa.Db.DataBaseExtensoes.GravarConfigGeral("W_ARQGERADOCAIXA", NumArqGerado.ToString());
            AlterarStatus(TituloBkp, "P", null);
 
        }

        /// <summary>
        /// Layout chosen for bank 341. It follows the 080 layout with marker 081, but every title
        /// yields two detail records, the J record and a J52 record naming payer and payee, so
        /// record counts use twice the title count.
        /// </summary>
        private static void GerarArqFrebraban081(EmpresaNf Empresa, List<ContasAPagar> Titulos, DadosBancarios Banco)
        {

            byte LoteFolha = 0;
            Pessoa Fornecedor = new Pessoa();
            List<ContasAPagar> TituloBkp = new List<ContasAPagar>();
            TituloBkp.AddRange(Titulos);
            StringBuilder Linha = new StringBuilder();
            StreamWriter SW = new StreamWriter(@"C:\SOLDAREN\CPG" + Geral.Geral.NumeroLoja.ToString() + DateTime.Now.ToString("ddMM") + ".txt");
            //Header Arquivo			
            string Servico = "";
            if (Banco.NumBanco == 399)
                Servico = "CPGY2K";

            int NumArqGerado = Convert.ToInt32("0" + ConfiguracaoGeral.W_ARQGERADOCAIXA);
            if (NumArqGerado == 0)
                NumArqGerado = 1;
            string Banco_Descricao = DadosBancarios.BuscarBanco(Empresa.CodEmpresa).Find(i => i.CodEnum == Banco.NumBanco.ToString()).Descricao;
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "00000");
            Linha.Append("      081");
            Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + Function.FormatString("", 20, 0) + Function.FormatNumeric(Banco.NumAgencia, 5) + " " + Function.FormatNumeric(Banco.NumConta, 12) + " " + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0) + Function.FormatString(Banco_Descricao, 30, 0));
            Linha.Append(Function.FormatString("", 10, 0) + "1" + DateTime.Now.ToString("ddMMyyyyHHmmss") + Function.FormatNumeric(0, 14));
            Linha.Append(Function.FormatString("", 69, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            //TRANSFERENCIA E COBRANÇA DIFERENTE
            for (int Lote = 0; Lote < 2; Lote++)
            {
                int Reg = 30 + Lote;
                if (Lote == 0)
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) == Banco.NumBanco);
                else
                    Titulos = TituloBkp.FindAll(b => Convert.ToInt32(b.NumeroDuplicata.Substring(0, 3)) != Banco.NumBanco);
                if (Titulos.Count > 0)
                {
                    LoteFolha++;
                    //Header Lote
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "1");
                    Linha.Append("C20" + Function.FormatNumeric(Reg, 2) + "030");
                    Linha.Append(" ");
                    Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 14) + Function.FormatString("", 20, 0) + Function.FormatNumeric(Banco.NumAgencia, 5) + " " + Function.FormatNumeric(Banco.NumConta, 12) + " " + Function.FormatString(Banco.DVAgConta, 1, 0) + Function.FormatString(Empresa.RazaoSocial, 30, 0));
                    Linha.Append(Function.FormatString("", 40, 0));
                    Linha.Append(Function.FormatString(Empresa.Endereco, 30, 0) + Function.FormatNumeric(Empresa.NumCasa, 5) + Function.FormatString("", 15, 0) + Function.FormatString(Empresa.NomeCidade, 20, 0) + Function.FormatNumeric(Convert.ToInt32("0" + Function.LimparCaracteres(Empresa.CEP)), 8) + Empresa.UF + Function.FormatString("", 8, 0) + Function.FormatString("", 10, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                    // SeqRegistroLote holds the last sequence used in the current lot and restarts
                    // at 0 for each lot.
                    int SeqRegistroLote = 0;
                    foreach (var item in Titulos)
                    {                       
                        // The first title gets J at 1 and J52 at 2, leaving SeqRegistroLote at 2;
                        // the second gets 3 and 4.
                        int SequenciaGerada = SeqRegistroLote + 1;
                        // The supplier record supplies the payee name for the J record and its Cpf
                        // for the J52 record.
                        Geral.Pessoa pessoa = Geral.Pessoa.Buscar(item.CodFornecedor);
                        //Segmento J
                        Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "3");
                        Linha.Append(Function.FormatNumeric(SequenciaGerada, 5) + "J000");
                        Linha.Append(Function.FormatNumeric(CalcularCodigoBarra(item.NumeroDuplicata), 44) + Function.FormatString(pessoa.Nome, 30, 0) + item.DataVencimento.ToString("ddMMyyyy"));
                        Linha.Append(Function.FormatNumeric(item.ValorTotal.ToString("F"), 15) + Function.FormatNumeric(item.Desconto.ToString("F"), 15) + Function.FormatNumeric(item.Acrescimos.ToString("F"), 15));
                        Linha.Append(DateTime.Now.ToString("ddMMyyyy") + Function.FormatNumeric(item.ValorLiquido.ToString("F"), 15) + Function.FormatNumeric(0, 15) + Function.FormatNumeric(item.NumeroLanc.ToString(), 20) + Function.FormatString("", 38, 0));
                        SW.WriteLine(Linha.ToString());
                        Linha.Remove(0, Linha.Length);
                        //Segmento J52
                        SeqRegistroLote = SequenciaGerada + 1;
                        Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "3");
                        Linha.Append(Function.FormatNumeric(SeqRegistroLote, 5) + "J000");
                        Linha.Append("52");
                        // The company CNPJ and the payee Cpf each take fifteen positions after a
                        // leading 2; the third block is a 0 followed by zeros and blanks.
                        Linha.Append("2" + Function.FormatNumeric(Empresa.Cnpj, 15) + Function.FormatString(Empresa.RazaoSocial, 40, 0));
                        Linha.Append("2" + Function.FormatNumeric(pessoa.Cpf, 15) + Function.FormatString(pessoa.Nome, 40, 0));
                        Linha.Append("0" + Function.FormatNumeric(0, 15) + Function.FormatString("", 40, 0) + Function.FormatString("", 53, 0));
                        SW.WriteLine(Linha.ToString());
                        Linha.Remove(0, Linha.Length);
                    }                  
                    Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "000" + LoteFolha.ToString() + "5");
                    Linha.Append(Function.FormatString("", 9, 0));
                    // Two records per title plus lot header and trailer: three titles give 3 * 2 +
                    // 2 = 8.
                    Linha.Append(Function.FormatNumeric((Titulos.Count * 2) + 2, 6) + Function.FormatNumeric(Titulos.Sum(i => i.ValorLiquido).ToString("F"), 18) + Function.FormatNumeric(0, 18) + Function.FormatString("", 181, 0));
                    SW.WriteLine(Linha.ToString());
                    Linha.Remove(0, Linha.Length);
                }
            }
            //Trailer Arquivo
            Linha.Append(Function.FormatNumeric(Banco.NumBanco, 3) + "99999");
            Linha.Append(Function.FormatString("", 9, 0));
            // Two per title, two per written lot, plus file header and trailer: three titles in
            // one lot give 6 + 2 + 2 = 10.
            Linha.Append(Function.FormatNumeric(LoteFolha, 6) + Function.FormatNumeric((TituloBkp.Count * 2) + (LoteFolha * 2) + 2, 6) + Function.FormatString("", 211, 0));
            SW.WriteLine(Linha.ToString());
            Linha.Remove(0, Linha.Length);
            SW.Close();
            DalviZa.Db.DataBaseExtensoes.GravarConfigGeral("W_ARQGERADOCAIXA", NumArqGerado.ToString());
            AlterarStatus(TituloBkp, "P", null);

        }

        public static void GerarArqPagamento(EmpresaNf Empresa, List<ContasAPagar> Titulos, DadosBancarios Banco)
        {
            // Bank 104 gets the layout with the running file number, 341 the layout with J52
            // records, and any other bank the generic one; each of them writes the file and then
            // marks the titles through AlterarStatus.
            if (Banco.NumBanco.IN(104))
                GerarArqFrebraban050(Empresa, Titulos, Banco);            
            else if (Banco.NumBanco.IN(341))
                GerarArqFrebraban081(Empresa, Titulos, Banco);            
            else
                GerarArqFrebraban(Empresa, Titulos, Banco);
        }

        /// <summary>
        /// Atualiza Status ContasAPagar e se for NF a NfEntradaboleto
        /// </summary>
        /// <param name="Contas"></param>
        public static void AlterarStatus(List<ContasAPagar> Contas, string status, DateTime? dataPag = null)
        {
            // Per entry, in this order: boleto items with the same company and bar code
            // (NumeroDuplicata) are set to B with the entry's account, whatever status was passed;
            // a Tipo 1 entry then becomes a new ContasAPagar row; finally that row's status and
            // account are updated.
            DataBaseHelper BD = new DataBaseHelper();
            foreach (var item in Contas)
            {
                BD.LimparParametros();
                BD.AddParametros("@CodEmpresa", item.CodEmpresa);
                BD.AddParametros("@CodBarra", item.NumeroDuplicata);
                BD.AddParametros("@idContaBancaria", item.IdContaBancaria);
                // This runs for Tipo 0 entries too, touching only rows whose CodBarra equals the
                // entry's NumeroDuplicata.
                BD.ExecuteNonQuery("UPDATE NfEntradaBoletoItens SET Status = 'B', IdContaBancaria = @idContaBancaria Where CodEmpresa = @CodEmpresa  AND CodBarra = @CodBarra;", eTipoReplicacao.Master);
                // The caller's object changes in place: Tipo 0, a fresh NumeroLanc from the insert
                // and status P. Because Tipo is then 0, passing the same list again inserts no
                // second copy. The insert must come before the update below so that NumeroLanc
                // points at an existing row.
                if (item.Tipo == 1)
                {
                    BD.LimparParametros();
                    item.Tipo = 0;
                    item.NumeroLanc = 0;
                    item.Status = "P";
                    item.Obs = "Conta gerada automaticamente a partir de boleto";
                    item.NumeroLanc = ContasAPagar.Salvar(item, eTipoPersistencia.Insert);
                }

                BD.LimparParametros();
                BD.AddParametros("@CodEmpresa", item.CodEmpresa);
                BD.AddParametros("@NumeroLanc", item.NumeroLanc);
                BD.AddParametros("@idContaBancaria", item.IdContaBancaria);
                BD.AddParametros("@Status", status);

                // DataCompensacao is written only for status B with a date; any other status, or B
                // without a date, leaves it as stored.
                if (status == "B" && dataPag != null)
                {
                    BD.AddParametros("@DataCompensacao", dataPag);
                    BD.ExecuteNonQuery("UPDATE contasAPagar Set Status = @Status, DataCompensacao = @DataCompensacao, IdContaBancaria = @idContaBancaria Where CodEmpresa = @CodEmpresa AND NumeroLanc = @NumeroLanc", eTipoReplicacao.Master);
                }
                else
                {
                    BD.ExecuteNonQuery("UPDATE contasAPagar Set Status = @Status, IdContaBancaria = @idContaBancaria Where CodEmpresa = @CodEmpresa AND NumeroLanc = @NumeroLanc", eTipoReplicacao.Master);
                }
            }

        }

        /// <summary>
        /// Atualiza Status ContasAPagar e se for NF a NfEntradaboleto
        /// </summary>
        /// <param name="Contas"></param>
        public static void AlterarStatusConta(ContasAPagar Contas, char Status)
        {
            // Tipo 1 entries also update the boleto items with the same company and bar code. The
            // ContasAPagar update always runs, by company and NumeroLanc. Single quotes are
            // doubled, and a null NumeroDuplicata is treated as empty text.
            if (Contas.Tipo == 1)
            {
                DAL.ExecuteNonQuery(CommandSql.Select("UPDATE NfEntradaBoletoItens Set Status ='" + Status.ToString().Replace("'", "''") + "' Where CodEmpresa=" + Contas.CodEmpresa.ToString() + " AND CodBarra ='" + (Contas.NumeroDuplicata ?? "").Replace("'", "''") + "'"));
            }
            DAL.ExecuteNonQuery(CommandSql.Select("UPDATE contasAPagar Set Status ='" + Status.ToString().Replace("'", "''") + "' Where CodEmpresa=" + Contas.CodEmpresa.ToString() + " AND NumeroLanc =" + Contas.NumeroLanc.ToString()));

        }

        /// <summary>
        /// Calcula o Codigo de Barras a partir de uma linha digitavel sem Digito verificador
        /// </summary>
        /// <param name="LinhaDig"></param>
        /// <returns></returns>
        public static string CalcularCodigoBarra(string LinhaDig)
        {
            // Only digits are kept, and shorter input is padded with zeros on the right to 47;
            // longer input is not cut, and only its first 47 digits are read. A null LinhaDig
            // makes Regex.Replace throw.
            string CodBarra = Regex.Replace(LinhaDig, "[^0-9]", "");
            if (CodBarra.Length < 47)
            {
                CodBarra = CodBarra.PadRight(47, '0');
            }
            // Digits are reordered into 44: positions 0-3, then 32-46, then 4-8, 10-19 and 21-30,
            // dropping positions 9, 20 and 31. This undoes CalcularLinhaDig, so the line it builds
            // from a code turns back into that same code here.
            CodBarra = CodBarra.Substring(0, 4) + CodBarra.Substring(32, 15) + CodBarra.Substring(4, 5) + CodBarra.Substring(10, 10) + CodBarra.Substring(21, 10);
            int digitoSeisq = Geral.Geral.DigitoModulo11(CodBarra.Substring(0, 4) + CodBarra.Substring(5, 39));
            return CodBarra;
        }

        /// <summary>
        /// Calcula a Linha Digitavel a Partir do Codigo de Barras
        /// </summary>
        /// <param name="CodBarra"></param>
        /// <returns></returns>
        public static string CalcularLinhaDig(string CodBarra)
        {
            try
            {
                // Digits only, zero-padded to 44 on the right; any exception, a null argument
                // included, is caught and yields an empty string.
                string code = Regex.Replace(CodBarra, "[^0-9]", "");
                if (code.Length < 44)
                {
                    code = code.PadRight(44, '0');
                }
                // The first field joins code positions 0-3 and 19-23; each of the first three
                // fields is followed by its own DigitoModule10 digit.
                string linha1 = code.Substring(0, 4) + code.Substring(19, 5);
                int digiUm = linha1.DigitoModule10();
                string linha2 = code.Substring(24, 10);
                int digiDois = linha2.DigitoModule10();
                string linha3 = code.Substring(34, 10);
                int digiTres = linha3.DigitoModule10();
                // The last field is code positions 4-18 in order with no digit of its own, giving
                // 10 + 11 + 11 + 15 = 47 digits with no separators.
                string linha4 = code.Substring(4, 1) + code.Substring(5, 4) + code.Substring(9, 10);
                string linha5 = linha1 + digiUm.ToString() + linha2 + digiDois.ToString() + linha3 + digiTres.ToString() + linha4;
                return linha5;

            }
            catch
            {
                return "";
            }

        }

        public static long ProxNumLanc()
        {
            // Unlike the per-company numbering in GravarConta and Inserir, this takes the highest
            // NumeroLanc over all companies, cast to numeric, plus one; an empty table gives 1.
            long prox = Convert.ToInt64(DAL.ExecuteScalar(EvveTia.Classes.AcessoDados.CommandSql.Select("SELECT COALESCE(MAX(CAST(NumeroLanc as numeric)),0)+1 from contasAPagar ")));
            return prox;
        }

        /// <summary>
        /// Each linked entry receives codConta and status A before its insert, so the caller's
        /// objects are changed; an empty list inserts nothing.
        /// </summary>
        public static void GravarContaVinculada(List<ContasVinculadas> listaPedidos, long codConta)
        {
            DbHelper BD = new DbHelper();
                        
            foreach (ContasVinculadas item in listaPedidos)
            {
                item.CodConta = codConta;
                item.Status = "A";
                BD.ExecuteNonQueryObjeto(item, eTipoPersistencia.Insert, eTipoReplicacao.MasterNetwork);
            }
        }
    }
}
