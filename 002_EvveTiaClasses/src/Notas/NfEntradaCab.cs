/*
 * Reads and writes the headers of incoming invoices in the NfEntradaCab table, which are keyed by
 * launch number, company code, access key and invoice number. Static methods run parameterized SQL
 * through DbHelper. Each write passes a company code so the change is replicated for that store.
 * GravarNota saves a new note and AlterarNota replaces an existing one. Both fill the item and
 * payment-slip lists with the header's keys before building their command batches, so those lists
 * are changed in place. Search methods filter by store using the static NumeroLoja, treat their
 * string filters as LIKE patterns, and return header objects mapped by column name.
 */
using System.Collections.Generic;
using System.Data;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Compras;
using EvveTia.Classes.Config;
using EvveTia.Classes.Estoque;
using EvveTia.Classes.Financeiro;
using EvveTia.Classes.Geral;
using DalviZa;
using DalviZa.Db;

namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// Some statements below qualify tables with a database prefix and others leave them
    /// unqualified, so the unqualified ones resolve against the connection's current database.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class NfEntradaCab : NFBaseCab
    {
        public string UsuarioLanc { get; set; }

        public string EstacaoLanc { get; set; }

        /// <summary>
        /// This is kept as text, not as a date. GetPesquisaNF2 and GetPesquisaNF convert it with
        /// SQL style 103, so it must hold a day/month/year string for date searches on it to work.
        /// </summary>
        public string DataHoraAceiteNF { get; set; }

        public string ConfConferente { get; set; }

        public string ConfHora { get; set; }

        public System.DateTime ConfData { get; set; }

        /// <summary>
        /// Starts as "A". UpdateStatusNF and SetStatusNotaConsumoProprio set it to "F", and
        /// UpdateStatusConfNF writes whatever the caller has put here.
        /// </summary>
        public string ConfStatus { get; set; }

        public bool BoletoNF { get; set; }

        public byte NotaPBM { get; set; }

        /// <summary>
        /// Starts as "N" and becomes "S" through UpdateConfirmacaoRecNF. The searches read it
        /// through IsNull, so a NULL column is shown as "N".
        /// </summary>
        public string ConfRecNF { get; set; }

        public int CodEmpresa { get; set; }


        public override string CodSituacaoNF { get; set; }
        public override int RegimeTrib { get; set; }


        /// <summary>
        /// Gives a new note the defaults used when a header is first built or when a lookup finds
        /// nothing: series "1", status "A", type 1, regime 3, all amounts zero and slips enabled.
        /// </summary>
        public NfEntradaCab()
        {
            NumLanc = 0;
            CodPessoa = 0;
            CodEmpresa = 0;
            ChaveNFE = string.Empty;
            NumNF = string.Empty;
            SerieNF = "1";
            // Formatting the current time as dd/MM/yyyy and parsing it back drops the time of day,
            // so the emission date starts at midnight today. ConfData below is set the same way.
            DataEmissao = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            DataLanc = System.DateTime.Now;
            HoraLanc = string.Empty;
            ValorProd = 0;
            ValorFrete = 0;
            ValorSeguro = 0;
            ValorDesconto = 0;
            ValorOutro = 0;
            TotalNF = 0;
            ValorBCIcms = 0;
            ValorIcms = 0;
            ValorBCSubstTrib = 0;
            ValorIcmsSubstTrib = 0;
            ValorIpi = 0;
            InfAdicionais = string.Empty;
            Status = "A";
            TipoNF = 1;
            UsuarioLanc = string.Empty;
            EstacaoLanc = string.Empty;
            DataHoraAceiteNF = string.Empty;
            ConfConferente = string.Empty;
            ConfHora = string.Empty;
            ConfData = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            ConfStatus = "A";
            BoletoNF = true;
            NomePessoa = string.Empty;
            NomeEmpresa = string.Empty;
            NotaPBM = 0;
            ConfRecNF = "N";
            RegimeTrib = 3;
        }

        /// <summary>
        /// Counts the headers carrying this access key. A null scalar is treated as 0, so the
        /// method returns true only if at least one row matches.
        /// </summary>
        public static bool GetExistChaveNfe(string chaveNfe)
        {
            var SQL = new StringBuilder();
            SQL.Append("Select Count(ChaveNfe) ");
            SQL.Append("From SoldarenNEW..NfEntradaCab ");
            SQL.Append("Where ChaveNfe = @1 ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@1", chaveNfe);
            var qtd = ((new DbHelper().ExecuteScalar(dbCommand, false) ?? 0).ToInt32());
            return qtd > 0;
        }

        /// <summary>
        /// If several rows share the key, Max returns the status that sorts highest as text, so
        /// only one status comes back.
        /// </summary>
        public static string StatusNota(string chaveNfe)
        {
            var SQL = new StringBuilder();
            SQL.Append("Select Max(Status) ");
            SQL.Append("From SoldarenNEW..NfEntradaCab ");
            SQL.Append("Where ChaveNfe = @chaveNfe ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@chaveNfe", chaveNfe);
            return ((new DbHelper().ExecuteScalar(dbCommand, false)).ToString());
        }

        /// <summary>
        /// Both joins are inner, so a note whose person or company row is missing is not found. In
        /// that case the method returns a freshly built default header (NumLanc 0, empty key),
        /// never null.
        /// </summary>
        public static NfEntradaCab GetFindNFe(string chaveNFe)
        {
            var SQL = new StringBuilder();
            SQL.Append("Select NC.NumLanc,NC.CodPessoa, ");
            SQL.Append("NC.CodEmpresa,NC.ChaveNFE,NC.NumNF, ");
            SQL.Append("NC.SerieNF,NC.DataEmissao,NC.DataLanc, ");
            SQL.Append("NC.HoraLanc,NC.ValorProd,NC.ValorFrete, ");
            SQL.Append("NC.ValorSeguro,NC.ValorDesconto,NC.ValorOutro, ");
            SQL.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms, ");
            SQL.Append("NC.ValorBCSubstTrib,NC.ValorIcmsSubstTrib, ");
            SQL.Append("NC.ValorIpi,NC.InfAdicionais,NC.Status, ");
            SQL.Append("NC.TipoNF,NC.UsuarioLanc,NC.EstacaoLanc, ");
            SQL.Append("NC.DataHoraAceiteNF,NC.ConfConferente, ");
            SQL.Append("NC.ConfHora,NC.ConfData,NC.ConfStatus, ");
            SQL.Append("NC.BoletoNF,PE.Nome NomePessoa, ");
            SQL.Append("EM.RazaoSocial NomeEmpresa,NC.ConfRecNF  ");
            SQL.Append("From NfEntradaCab NC ");
            SQL.Append("Inner Join Pessoa PE ");
            SQL.Append("On NC.CodPessoa = PE.CodPessoa ");
            SQL.Append("Inner Join EmpresaNF EM ");
            SQL.Append("On NC.CodEmpresa = EM.CodEmpresa ");
            SQL.Append("Where NC.ChaveNfe = @ChaveNfe ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@ChaveNfe", chaveNFe);
            var nfEntrada = new DbHelper().GetObjeto<NfEntradaCab>(dbCommand) ?? new NfEntradaCab();
            return nfEntrada;
        }

        /// <summary>
        /// Stamps the launch data and the new status, and always sets ConfStatus to 'F'. The row
        /// must match all four keys, so nfCab must carry the NumLanc, CodEmpresa, ChaveNFE and
        /// NumNF that were stored.
        /// </summary>
        public static IDbCommand UpdateStatusNF(NfEntradaCab nfCab, bool executeCommand = true)
        {
            var SQL = new StringBuilder();
            SQL.Append("Update SoldarenNEW..NfEntradaCab Set ");
            SQL.Append("DataLanc = @1, ");
            SQL.Append("DataHoraAceiteNF = @2, ");
            SQL.Append("UsuarioLanc = @3, ");
            SQL.Append("EstacaoLanc = @4, ");
            SQL.Append("HoraLanc = @10, ");
            SQL.Append("Status = @5, ");
            SQL.Append("ConfStatus = 'F' ");
            SQL.Append("Where NumLanc = @6 ");
            SQL.Append("And CodEmpresa = @7 ");
            SQL.Append("And ChaveNFE = @8 ");
            SQL.Append("And NumNF = @9 ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@1", nfCab.DataLanc);
            dbCommand.AddParametros("@2", nfCab.DataHoraAceiteNF);
            dbCommand.AddParametros("@3", nfCab.UsuarioLanc);
            dbCommand.AddParametros("@4", nfCab.EstacaoLanc);
            dbCommand.AddParametros("@5", nfCab.Status);
            dbCommand.AddParametros("@6", nfCab.NumLanc);
            dbCommand.AddParametros("@7", nfCab.CodEmpresa);
            dbCommand.AddParametros("@8", nfCab.ChaveNFE);
            dbCommand.AddParametros("@9", nfCab.NumNF);
            dbCommand.AddParametros("@10", nfCab.HoraLanc);
            // With executeCommand false, the command is built but not run, so the caller can put
            // it into its own batch and execute it there.
            if (!executeCommand) return dbCommand;
            new DbHelper().ExecuteNonQuery(dbCommand, eTipoReplicacao.Replicacao2,new[]{nfCab.CodEmpresa});
            return dbCommand;
        }

        /// <summary>
        /// Writes only the conference fields (status, time, date, conferente), taking them from
        /// nfCab. The four keys must match a stored header exactly, or no row is changed.
        /// </summary>
        public static void UpdateStatusConfNF(NfEntradaCab nfCab)
        {
            var SQL = new StringBuilder();
            SQL.Append("Update SoldarenNEW..NfEntradaCab Set ");
            SQL.Append("ConfStatus = @1, ");
            SQL.Append("ConfHora = @2, ");
            SQL.Append("ConfData = @3, ");
            SQL.Append("ConfConferente = @4 ");
            SQL.Append("Where NumLanc = @5 ");
            SQL.Append("And CodEmpresa = @6 ");
            SQL.Append("And ChaveNFE = @7 ");
            SQL.Append("And NumNF = @8 ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@1", nfCab.ConfStatus);
            dbCommand.AddParametros("@2", nfCab.ConfHora);
            dbCommand.AddParametros("@3", nfCab.ConfData);
            dbCommand.AddParametros("@4", nfCab.ConfConferente);
            dbCommand.AddParametros("@5", nfCab.NumLanc);
            dbCommand.AddParametros("@6", nfCab.CodEmpresa);
            dbCommand.AddParametros("@7", nfCab.ChaveNFE);
            dbCommand.AddParametros("@8", nfCab.NumNF);
            new DbHelper().ExecuteNonQuery(dbCommand, eTipoReplicacao.Replicacao2, new[] { nfCab.CodEmpresa });
        }

        /// <summary>
        /// Marks receipt confirmation on every header with this access key, whatever its company.
        /// Replication is aimed at the current store's NumeroLoja instead of a company code taken
        /// from the note.
        /// </summary>
        public static void UpdateConfirmacaoRecNF(string chaveNFe)
        {
            var SQL = new StringBuilder();
            SQL.Append("Update SoldarenNEW..NfEntradaCab Set ");
            SQL.Append("ConfRecNF = 'S' ");
            SQL.Append("Where ChaveNFE = @chaveNFe ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@chaveNFe", chaveNFe);
            new DbHelper().ExecuteNonQuery(dbCommand, eTipoReplicacao.Replicacao2, new []{GerenciadorStatico.NumeroLoja});
        }

        /// <summary>
        /// Removes only the header row that matches all four keys. Item and slip rows are left in
        /// place by this statement.
        /// </summary>
        public static void DeleteNF(NfEntradaCab nfCab)
        {
            var SQL = new StringBuilder();
            SQL.Append("Delete From SoldarenNEW..NfEntradaCab ");
            SQL.Append("Where NumLanc = @1 ");
            SQL.Append("And CodEmpresa = @2 ");
            SQL.Append("And ChaveNFE = @3 ");
            SQL.Append("And NumNF = @4 ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@1", nfCab.NumLanc);
            dbCommand.AddParametros("@2", nfCab.CodEmpresa);
            dbCommand.AddParametros("@3", nfCab.ChaveNFE);
            dbCommand.AddParametros("@4", nfCab.NumNF);
            new DbHelper().ExecuteNonQuery(dbCommand, eTipoReplicacao.Replicacao2, new[] { nfCab.CodEmpresa });
        }

        /// <summary>
        /// The NumNF, status and Conferida filters are LIKE patterns, so passing "%" matches
        /// everything. Rows whose ConfRecNF is NULL never satisfy LIKE and drop out even with "%".
        /// The supplier name is looked up by matching Pessoa.CPF against the 14 characters of the
        /// access key that start at position 7.
        /// </summary>
        public static List<NfEntradaCab> GetPesquisaNF2(System.DateTime dataInicial, System.DateTime dataFinal,
            string numNF, string nomePessoa, string status, int codEmpresa, string Conferida = "%", int tipoData = 0)
        {
            var SQL = new StringBuilder();
            SQL.Append("Select ");
            SQL.Append("NC.NumLanc,NC.CodPessoa,NC.CodEmpresa,NC.ChaveNFE, ");
            SQL.Append("NC.NumNF,NC.SerieNF,NC.DataEmissao,NC.DataLanc, ");
            SQL.Append("NC.HoraLanc,NC.ValorProd,NC.ValorFrete, ");
            SQL.Append("NC.ValorSeguro,NC.ValorDesconto,NC.ValorOutro, ");
            SQL.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms,NC.ValorBCSubstTrib, ");
            SQL.Append("NC.ValorIcmsSubstTrib,NC.ValorIpi,NC.InfAdicionais, ");
            SQL.Append("NC.TipoNF,(SELECT TOP 1 Nome from Detnew..Pessoa where CPF = SUBSTRING(ChaveNFE,7,14)) as  NomePessoa,NC.Status, ");
            SQL.Append("EM.RazaoSocial NomeEmpresa, ");
            SQL.Append("Isnull(NC.ConfRecNF,'N')ConfRecNF ");
            SQL.Append("From SoldarenNEW..NfEntradaCab NC ");
            SQL.Append("Inner Join EmpresaNF EM ");
            SQL.Append("On NC.CodEmpresa = EM.CodEmpresa ");
            SQL.Append("Where NC.NumNF Like @numNF ");
            SQL.Append("And NC.Status LIKE @status ");
            SQL.Append("And NC.ConfRecNF LIKE @Conferida ");
            // The company filter is added to the SQL only for store numbers 1 through 98, while
            // the parameter is added for any store number above 0.
            if (GerenciadorStatico.NumeroLoja > 0 && GerenciadorStatico.NumeroLoja < 99) SQL.Append("And NC.CodEmpresa = @codEmpresa ");
            // A tipoData of 0 filters on DataLanc. Any other value filters on DataHoraAceiteNF
            // after converting it as dd/mm/yyyy, so rows holding text in another format can fail
            // that conversion.
            SQL.Append(tipoData == 0 ? "And NC.DataLanc between @dataInicial And @dataFinal " : "And CAST(CONVERT(datetime, NC.DataHoraAceiteNF, 103) as datetime) between @dataInicial And @dataFinal ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@dataInicial ", dataInicial);
            dbCommand.AddParametros("@dataFinal", dataFinal);
            dbCommand.AddParametros("@numNF", numNF);
            dbCommand.AddParametros("@status", status);
            dbCommand.AddParametros("@Conferida", Conferida);
            if (GerenciadorStatico.NumeroLoja > 0) dbCommand.AddParametros("@codEmpresa", codEmpresa);
            return new DbHelper().GetListaObjetos<NfEntradaCab>(dbCommand);
        }

        /// <summary>
        /// Works like GetPesquisaNF2, except that the supplier comes from an inner join on Pessoa
        /// and is also filtered by name with LIKE. Notes without a matching person are therefore
        /// excluded.
        /// </summary>
        public static List<NfEntradaCab> GetPesquisaNF(System.DateTime dataInicial, System.DateTime dataFinal,
            string numNF, string nomePessoa, string status, int codEmpresa, string Conferida = "%", int tipoData = 0)
        {
            var SQL = new StringBuilder();
            SQL.Append("Select ");
            SQL.Append("NC.NumLanc,NC.CodPessoa,NC.CodEmpresa,NC.ChaveNFE, ");
            SQL.Append("NC.NumNF,NC.SerieNF,NC.DataEmissao,NC.DataLanc, ");
            SQL.Append("NC.HoraLanc,NC.ValorProd,NC.ValorFrete, ");
            SQL.Append("NC.ValorSeguro,NC.ValorDesconto,NC.ValorOutro, ");
            SQL.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms,NC.ValorBCSubstTrib, ");
            SQL.Append("NC.ValorIcmsSubstTrib,NC.ValorIpi,NC.InfAdicionais, ");
            SQL.Append("NC.TipoNF,PE.Nome NomePessoa,NC.Status, ");
            SQL.Append("EM.RazaoSocial NomeEmpresa, ");
            SQL.Append("Isnull(NC.ConfRecNF,'N')ConfRecNF ");
            SQL.Append("From SoldarenNEW..NfEntradaCab NC ");
            SQL.Append("Inner Join SoldarenNEW..Pessoa PE ");
            SQL.Append("On NC.CodPessoa = PE.CodPessoa ");
            SQL.Append("Inner Join EmpresaNF EM ");
            SQL.Append("On NC.CodEmpresa = EM.CodEmpresa ");
            SQL.Append("Where NC.NumNF Like @numNF ");
            SQL.Append("And PE.Nome Like @nomePessoa ");
            SQL.Append("And NC.Status LIKE @status ");
            SQL.Append("And NC.ConfRecNF LIKE @Conferida ");
            if (GerenciadorStatico.NumeroLoja > 0) SQL.Append("And NC.CodEmpresa = @codEmpresa ");
            // When the status filter is exactly "A", no date condition is added and open notes are
            // listed whatever their dates. A pattern such as "%" still gets the date filter.
            if (status != "A") SQL.Append(tipoData == 0 ? "And NC.DataLanc between @dataInicial And @dataFinal " : "And CAST(CONVERT(datetime, NC.DataHoraAceiteNF, 103) as datetime) between @dataInicial And @dataFinal ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            // Date parameters are added only when their placeholders were written into the SQL, so
            // the text and the parameter list stay in step.
            if (status != "A")
            {
                dbCommand.AddParametros("@dataInicial ", dataInicial);
                dbCommand.AddParametros("@dataFinal", dataFinal);
                }
            dbCommand.AddParametros("@numNF", numNF);
            dbCommand.AddParametros("@nomePessoa", nomePessoa);
            dbCommand.AddParametros("@status", status);
            dbCommand.AddParametros("@Conferida", Conferida);
            if (GerenciadorStatico.NumeroLoja > 0)  dbCommand.AddParametros("@codEmpresa", codEmpresa);
            return new DbHelper().GetListaObjetos<NfEntradaCab>(dbCommand);
        }

        /// <summary>
        /// Lists finalized notes that still have at least one item with a divergence not marked 'F'
        /// and operation type 1, 2 or 3. The Group By collapses the joined item rows, so a note
        /// with three such items appears once. Items whose StatusDiverg is NULL fail the &lt;&gt;
        /// test and do not count.
        /// </summary>
        public static List<NfEntradaCab> GetNfDevPendente()
        {
            var SQL = new StringBuilder();
            SQL.Append("Select ");
            SQL.Append("NC.NumLanc,NC.CodPessoa, ");
            SQL.Append("NC.CodEmpresa,NC.NumNF, ");
            SQL.Append("NC.DataEmissao,NC.DataLanc, ");
            SQL.Append("PE.Nome NomePessoa,EM.RazaoSocial NomeEmpresa  ");
            SQL.Append("From NfEntradaCab NC ");
            SQL.Append("Inner Join NfEntradaItens NI ");
            SQL.Append("On NC.NumLanc = NI.NumLanc ");
            SQL.Append("And NC.CodEmpresa = NI.CodEmpresa ");
            SQL.Append("Inner Join Pessoa PE ");
            SQL.Append("On NC.CodPessoa = PE.CodPessoa ");
            SQL.Append("Inner Join EmpresaNF EM ");
            SQL.Append("On NC.CodEmpresa = EM.CodEmpresa ");
            SQL.Append("Where NC.Status = 'F' ");
            SQL.Append("And NI.StatusDiverg <> 'F' ");
            SQL.Append("And NI.ConfTipoOperacao In(1,2,3) ");
            SQL.Append("Group By ");
            SQL.Append("NC.NumLanc,NC.CodPessoa, ");
            SQL.Append("NC.CodEmpresa,NC.NumNF, ");
            SQL.Append("NC.DataEmissao,NC.DataLanc, ");
            SQL.Append("PE.Nome,EM.RazaoSocial  ");
            return new DbHelper().GetListaObjetos<NfEntradaCab>(DbHelper.CriarComando(SQL.ToString(), 120));
        }

        /// <summary>
        /// Saves a new note as a single replicated batch of header, items and slip rows, then runs
        /// the stock update as a second, separate batch. If the second call fails, the note stays
        /// saved without its stock movement.
        /// </summary>
        public static void GravarNota(NfEntradaCab nfCab, List<NfEntradaItens> lstNfItens,
            List<NfEntradaBoletoItens> lstBoletoItens)
        {
            // The launch number is the current maximum plus one. For example, if the highest
            // stored NumLanc is 41, the new note gets 42, and every item and slip row below
            // receives 42 as well.
            var numlanc = Gerenciador.MaxValue(new NfEntradaCab(), "NumLanc").ToInt64() + 1;
            nfCab.NumLanc = numlanc;
            int item = 0;
            lstNfItens.ForEach(l =>
            {
                // Items are renumbered 1, 2, 3 in list order, so any SeqItem already set on them
                // is overwritten.
                l.SeqItem = ++item;
                l.NumLanc = nfCab.NumLanc;
                l.NumNF = nfCab.NumNF;
                l.CodEmpresa = nfCab.CodEmpresa;
                l.ChaveNFE = nfCab.ChaveNFE;
            });

            lstBoletoItens.ForEach(l =>
            {
                l.NumLanc = nfCab.NumLanc;
                l.CodEmpresa = nfCab.CodEmpresa;
                l.CodPessoa = nfCab.CodPessoa;
                l.ChaveNfe = nfCab.ChaveNFE;
            });

            var lstCommand = new List<IDbCommand> { nfCab.GerarComando() };
            lstCommand.AddRange(lstNfItens.GerarListaComandos());
            // A slip header is added only when there are slip items, and only if ExistBoletoCab
            // finds none for these keys. This keeps a second header from being inserted for the
            // same note.
            if (lstBoletoItens.Count > 0)
            {
                var boletoCab = new NfEntradaBoletoCab { ChaveNFE = nfCab.ChaveNFE, CodEmpresa = nfCab.CodEmpresa, NumLanc = nfCab.NumLanc, NumNF = nfCab.NumNF };
                if (!NfEntradaBoletoCab.ExistBoletoCab(boletoCab))
                {
                    lstCommand.Add(CommandSql.Insert(boletoCab));
                }
                lstCommand.AddRange(Gerenciador.ListObjectCommand(lstBoletoItens, 1));
            }
            new DbHelper().ExecuteNonQueryListaComandos(lstCommand, eTipoReplicacao.Replicacao2, new[] { nfCab.CodEmpresa });
            new DbHelper().ExecuteNonQueryListaComandos(NfEntradaItens.GetAtualizarEstoque(lstNfItens));
        }

        /// <summary>
        /// Replaces an existing note under its current NumLanc, which the caller must supply. Stock
        /// is reversed, all header, item and slip rows are deleted, and everything is inserted
        /// again with a fresh stock update, all in one replicated batch.
        /// </summary>
        public static void AlterarNota(NfEntradaCab nfCab, List<NfEntradaItens> lstNfItens,
            List<NfEntradaBoletoItens> lstBoletoItens)
        {
            // Items are renumbered from 1 exactly as in GravarNota, so the reinserted rows get
            // consecutive SeqItem values whatever they had before.
            int item = 0;
            lstNfItens.ForEach(l =>
            {
                l.SeqItem = ++item;
                l.NumLanc = nfCab.NumLanc;
                l.NumNF = nfCab.NumNF;
                l.CodEmpresa = nfCab.CodEmpresa;
                l.ChaveNFE = nfCab.ChaveNFE;
            });

            lstBoletoItens.ForEach(l =>
            {
                l.NumLanc = nfCab.NumLanc;
                l.CodEmpresa = nfCab.CodEmpresa;
                l.CodPessoa = nfCab.CodPessoa;
                l.ChaveNfe = nfCab.ChaveNFE;
            });

            var lstCommand = new List<IDbCommand>();
            // The quantities of the items stored before the edit are taken away from ProdEstoque.
            // This must run before the items are deleted further down, because it reads those
            // rows. For example, a stored item with quantity 5 lowers stock by 5, and
            // GetAtualizarEstoque later applies the new quantity.
            var dbCommandUpdateEstoque = DbHelper.CriarComando($""+
            "UPDATE ProdEstoque Set Quantidade =(ProdEstoque.Quantidade - Nfentradaitens.Quantidade) "+
            "FROM DETNEW..Nfentradaitens "+
            "inner join DETNEW..ProdEstoque on Nfentradaitens.CodProduto = ProdEstoque.CodProduto and Nfentradaitens.CodEmpresa = ProdEstoque.CodEmpresa "+
            "Where NumLanc = @NumLanc And Nfentradaitens.CodEmpresa = @CodEmpresa;");
            dbCommandUpdateEstoque.AddParametros("@NumLanc", nfCab.NumLanc);
            dbCommandUpdateEstoque.AddParametros("@CodEmpresa", nfCab.CodEmpresa);
            lstCommand.Add(dbCommandUpdateEstoque);

            // These deletes match only NumLanc and CodEmpresa, so every header, item and slip row
            // of this launch in the company is removed, whatever its key or invoice number.
            var dbCommandNFEntradaCab = DbHelper.CriarComando($"Delete From NfEntradaCab Where NumLanc = @NumLanc And CodEmpresa = @CodEmpresa;");
            dbCommandNFEntradaCab.AddParametros("@NumLanc", nfCab.NumLanc);
            dbCommandNFEntradaCab.AddParametros("@CodEmpresa", nfCab.CodEmpresa);
            lstCommand.Add(dbCommandNFEntradaCab);

            var dbCommandNFEntradaItens = DbHelper.CriarComando($"Delete From NfEntradaItens Where NumLanc = @NumLanc And CodEmpresa = @CodEmpresa;");
            dbCommandNFEntradaItens.AddParametros("@NumLanc", nfCab.NumLanc);
            dbCommandNFEntradaItens.AddParametros("@CodEmpresa", nfCab.CodEmpresa);
            lstCommand.Add(dbCommandNFEntradaItens);

            var dbCommandNFEntradaBoletoItens = DbHelper.CriarComando($"Delete From NfEntradaBoletoItens Where NumLanc = @NumLanc And CodEmpresa = @CodEmpresa;");
            dbCommandNFEntradaBoletoItens.AddParametros("@NumLanc", nfCab.NumLanc);
            dbCommandNFEntradaBoletoItens.AddParametros("@CodEmpresa", nfCab.CodEmpresa);
            lstCommand.Add(dbCommandNFEntradaBoletoItens);

            var dbCommandNFEntradaBoletoCab = DbHelper.CriarComando($@"Delete From NfEntradaBoletoCab Where NumLanc = @NumLanc And CodEmpresa = @CodEmpresa;");
            dbCommandNFEntradaBoletoCab.AddParametros("@NumLanc", nfCab.NumLanc);
            dbCommandNFEntradaBoletoCab.AddParametros("@CodEmpresa", nfCab.CodEmpresa);
            lstCommand.Add(dbCommandNFEntradaBoletoCab);

            lstCommand.AddRange(new List<NfEntradaCab> { nfCab }.GerarListaComandos());
            lstCommand.AddRange(lstNfItens.GerarListaComandos());
            // Unlike GravarNota, the stock update for the new items runs in the same batch, after
            // the items are reinserted.
            lstCommand.AddRange(NfEntradaItens.GetAtualizarEstoque(lstNfItens));
            if (lstBoletoItens.Count > 0)
            {
                var boletoCab = new NfEntradaBoletoCab { ChaveNFE = nfCab.ChaveNFE, CodEmpresa = nfCab.CodEmpresa, NumLanc = nfCab.NumLanc, NumNF = nfCab.NumNF };
                // The batch has already deleted the slip header above, so it is always inserted
                // again with the slip items.
                lstCommand.AddRange(new List<NfEntradaBoletoCab> { boletoCab }.GerarListaComandos());
                lstCommand.AddRange(lstBoletoItens.GerarListaComandos());
            }
            new DbHelper().ExecuteNonQueryListaComandos(lstCommand, eTipoReplicacao.Replicacao2, new[] { nfCab.CodEmpresa });
        }

        /// <summary>
        /// Returns finalized notes with a 44-character access key, for the store in
        /// Geral.Geral.NumeroLoja, launched between the two dates. The company comes from that
        /// static value, not from a parameter. A null result becomes an empty list.
        /// </summary>
        public static List<NfEntradaCab> ConsultaNotasPeriodo(System.DateTime dataInicial, System.DateTime dataFinal)
        {
            var SQL = new StringBuilder();
            SQL.Append("Select NC.NumLanc,NC.CodPessoa, ");
            SQL.Append("NC.CodEmpresa,NC.ChaveNFE,NC.NumNF, ");
            SQL.Append("NC.SerieNF,NC.DataEmissao,NC.DataLanc, ");
            SQL.Append("NC.HoraLanc,NC.ValorProd,NC.ValorFrete, ");
            SQL.Append("NC.ValorSeguro,NC.ValorDesconto,NC.ValorOutro, ");
            SQL.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms, ");
            SQL.Append("NC.ValorBCSubstTrib,NC.ValorIcmsSubstTrib, ");
            SQL.Append("NC.ValorIpi,NC.InfAdicionais,NC.Status, ");
            SQL.Append("NC.TipoNF,NC.UsuarioLanc,NC.EstacaoLanc, ");
            SQL.Append("NC.DataHoraAceiteNF,NC.ConfConferente, ");
            SQL.Append("NC.ConfHora,NC.ConfData,NC.ConfStatus, ");
            SQL.Append("NC.BoletoNF ");
            SQL.Append("From NfEntradaCab NC ");
            SQL.Append("Where Status = 'F' ");
            SQL.Append("And len(NC.ChaveNFe) = 44 ");
            SQL.Append("And NC.CodEmpresa = @CodEmpresa ");
            SQL.Append("And NC.DataLanc Between  @dataInicial ");
            SQL.Append("And @dataFinal  ");
            var dbCommand = DbHelper.CriarComando(SQL.ToString(), 120);
            dbCommand.AddParametros("@CodEmpresa", Geral.Geral.NumeroLoja);
            dbCommand.AddParametros("@dataInicial", dataInicial);
            dbCommand.AddParametros("@dataFinal", dataFinal);
            return new DbHelper().GetListaObjetos<NfEntradaCab>(dbCommand) ?? new List<NfEntradaCab>();
        }

        /// <summary>
        /// Marks the note as status 'C' with ConfStatus 'F', and sets the conference date to the
        /// current time. The row is matched by NumLanc and CodEmpresa only.
        /// </summary>
        public static void SetStatusNotaConsumoProprio(NfEntradaCab nf)
        {
            var dbCommand =
                DbHelper.CriarComando(
                    "update detnew..NfEntradaCab set status = 'C', ConfStatus = 'F', confdata = @ConfData Where NumLanc = @NumLanc And CodEmpresa = @CodEmpresa;");
            dbCommand.AddParametros("@ConfData", System.DateTime.Now);
            dbCommand.AddParametros("@NumLanc", nf.NumLanc);
            dbCommand.AddParametros("@CodEmpresa", nf.CodEmpresa);
            new DbHelper().ExecuteNonQuery(dbCommand, eTipoReplicacao.Replicacao2,new []{nf.CodEmpresa});
        }

        /// <summary>
        /// BaseQuery comes from the base class and is expected to return the columns read below,
        /// including the aliases "pessoa" and "empresa". The [TABELA_NOTA] placeholder is replaced
        /// with this table's name before the key and company filter is appended.
        /// </summary>
        public NfEntradaCab GetNFBasePelaChave(string chave, int codEmpresa)
        {
            var cmd = DbHelper.CriarComando("");
            cmd.AddParametros("@p0", chave);
            cmd.AddParametros("@p1", codEmpresa);
            var where = new StringBuilder(" where cab.ChaveNFE = @p0 and cab.CodEmpresa = @p1");
            cmd.CommandText = BaseQuery.Replace("[TABELA_NOTA]", nameof(NfEntradaCab)) + where;
            using (IDataReader dr = new DbHelper().GetDataReader(cmd))
            while (dr.Read())
            {
                // Only the first row is read and returned. Status is turned into a label, and any
                // code other than "F", such as "C", shows as "Aberta". If no row matches, the
                // method returns a default header.
                return new NfEntradaCab()
                {
                    CodEmpresa = dr["CodEmpresa"].ToInt32(),
                    CodPessoa = dr["CodPessoa"].ToInt32(),
                    NomePessoa = dr["pessoa"].ToString(),
                    NomeEmpresa = dr["empresa"].ToString(),
                    ChaveNFE = dr["ChaveNFE"].ToString(),
                    NumLanc = dr["NumLanc"].ToInt64(),
                    NumNF = dr["NumNF"].ToString(),
                    SerieNF = dr["SerieNF"].ToString(),
                    Status = dr["Status"].ToString() == "F" ? "Finalizada" : "Aberta",
                    DataEmissao = System.Convert.ToDateTime(dr["DataEmissao"]),
                    DataLanc = System.Convert.ToDateTime(dr["DataLanc"]),

                };
            }
            return new NfEntradaCab();
        }
    }

}
