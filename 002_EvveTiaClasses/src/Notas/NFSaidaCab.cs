/*
 * Reads and writes the header of outgoing invoices, together with the item, lot and transport rows
 * that share its company code and launch number. Before anything is saved, the save methods copy
 * the header's keys onto every child object (CodEmpresa, NumLanc and also NumNF and ChaveNFE where
 * the child has them), so the rows can later be found, replaced or deleted by those keys. A launch
 * number must exist before MontarChaveNFe builds the access key, because the key embeds NumLanc.
 * The portal methods then write the returned protocol data back in a batch of commands. That batch
 * can also carry a stock decrement and a receivable entry, while cancellation can return stock.
 * The query methods compose SQL text and map the result rows onto this class.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Comum;
using EvveTia.Classes.Config;
using EvveTia.Classes.Estoque;
using EvveTia.Classes.Financeiro;
using EvveTia.Classes.Geral;
using EvveTia.Classes.PortalNFE;
using EvveTia.Classes.Notas.NFE;
using DalviZa.Db;
using DalviZa.Util;

namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// Outgoing invoice header; instances act both as rows read by the query methods and as the
    /// unit the static save methods persist.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class NFSaidaCab : NFBaseCab
    {

        #region [ PROPRIEDADES ]

        /// <summary>
        /// Gravar writes 'E', 'F' or 'N' into this column after the user prompt; it is separate
        /// from Status, which the portal update methods set.
        /// </summary>
        public string StatusNfe { get; set; }

        public string NumProtAut { get; set; }

        public string InfProtAut { get; set; }

        public string NumProtCanc { get; set; }

        public string InfProtCanc { get; set; }

        public string NumRecEnvLote { get; set; }

        public override string SignatureAut { get; set; }

        public override String NatOperacao { get; set; }

        /// <summary>
        /// Several branches are keyed on this code: 2, 6 and 7 zero item PIS/COFINS; 1, 4, 5, 6, 7
        /// and 11 trigger stock and receivable commands; 4 changes the stock quantity formula; 4
        /// and 11 return stock on cancellation.
        /// </summary>
        public int CodNatOper { get; set; }

        public string DataHoraRecAut { get; set; }

        public string MotivoCancelamento { get; set; }

        public override float ValorPis { get; set; }
        public override float ValorCofins { get; set; }

        public string DevDocRef { get; set; }

        /// <summary>
        /// AtualizarFaturaNfe stores its NumLancs text in this column.
        /// </summary>
        public string EstacaoLanc { get; set; }

        public override string TipoEmissao { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public override string CodSituacaoNF { get; set; }

        public override float ValorFCP { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public String xMsn { get; set; }

        /// <summary>
        /// Created with the object so that VerificaPessoa can read Detinatario.Cpf on an import
        /// without a null check, unless a caller assigns null.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public Pessoa Detinatario { get; set; } = new Pessoa();
        /// <summary>
        /// The static save methods take items and transport as separate arguments and do not read
        /// SaidaItens or Transporte.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public List<NFSaidaItens> SaidaItens { get; set; } = new List<NFSaidaItens>();

        [Coluna(NAO_MAPEADA = true)]
        public NFeTransporte Transporte { get; set; } = new NFeTransporte();


        #endregion [ PROPRIEDADES ]

        #region [ CONSTRUTORES ]

        /// <summary>
        /// Sets the protocol and text fields to empty strings so that queries and parameter binding
        /// never receive null for them on a new object. TipoEmissao starts at "1", the same default
        /// that MontarChaveNFe uses.
        /// </summary>
        public NFSaidaCab()
        {
            NumProtAut = string.Empty;
            InfProtAut = string.Empty;
            NumProtCanc = string.Empty;
            InfProtCanc = string.Empty;
            NumRecEnvLote = string.Empty;
            SignatureAut = string.Empty;
            DataHoraRecAut = string.Empty;
            MotivoCancelamento = string.Empty;
            DevDocRef = string.Empty;
            JustContigencia = string.Empty;
            TipoEmissao = "1";
        }

        #endregion [ CONSTRUTORES ]

        #region Metodos Estaticos
        /// <summary>
        /// Consulta as NFCe(Cupom Fiscal)
        /// </summary>
        public static List<NFSaidaCab> ConsultaNFCe(Int32 codEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            // Reads from a separate NFCe header table and renames HoraEmissao to HoraLanc and
            // StatusNFCe to Status, so the rows map onto this class's properties.
            StringBuilder cmd = new StringBuilder();

            cmd.Append("Select ");
            cmd.Append("NC.CodEmpresa,NC.NumLanc,NC.NumNF,NC.SerieNF,NC.ChaveNFE, ");
            cmd.Append("NC.CodPessoa,NC.DataEmissao, ");
            cmd.Append("NC.HoraEmissao HoraLanc,NC.ValorProd,NC.ValorFrete, ");
            cmd.Append("NC.ValorSeguro,NC.ValorDesconto,NC.ValorOutro,  ");
            cmd.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms,  ");
            cmd.Append("NC.ValorBCSubstTrib,NC.ValorIcmsSubstTrib, ");
            cmd.Append("NC.ValorIpi,NC.InfAdicionais,  ");
            cmd.Append("NC.TipoNF,NC.TipoEmissao, ");
            cmd.Append("NC.EstacaoLanc,NC.ValorPis,NC.ValorCofins, ");
            cmd.Append("NC.NumProtAut,NC.InfProtAut, ");
            cmd.Append("NC.NumProtCanc,NC.InfProtCanc,NC.NumRecEnvLote, ");
            cmd.Append("NC.NatOperacao,NC.DataHoraRecAut, ");
            cmd.Append("NC.CodNatOper,NC.CpfPessoa, ");
            cmd.Append("NC.StatusNFCe Status,NC.ValorTotTributo, ");
            // The LEFT join keeps rows that have no matching person, and COALESCE then fills
            // NomePessoa with the fixed literal.
            cmd.Append("COALESCE(PE.Nome,'COMSUMIDOR FINAL') NomePessoa, ");
            cmd.Append("NC.JustContigencia  ");
            cmd.Append("From Caixa..NFCeCab NC ");
            cmd.Append("LEFT Join SoldarenNew..Pessoa PE ");
            cmd.Append("On NC.CodPessoa = PE.CodPessoa ");
            cmd.Append("Where NC.CodEmpresa = @codEmpresa ");
            // Casting DataEmissao to date drops its time of day, so a row issued late on
            // dataFinal's day still falls inside the inclusive Between.
            cmd.Append("And CAST(NC.DataEmissao as date) Between @dataInicial And @dataFinal ");

            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@CodEmpresa", codEmpresa);
            IDbComand.AddParametros("@dataInicial", dataInicial);
            IDbComand.AddParametros("@dataFinal", dataFinal);

             // Each result row becomes one NFSaidaCab; an empty result gives an empty list.
             return new DbHelper().GetListaObjetos<NFSaidaCab>(IDbComand);

        }

        /// <summary>
        /// Returns every header joined to its person, with no company or date filter, sorted by
        /// person name and then emission date.
        /// </summary>
        public static List<NFSaidaCab> Buscar()
        {
            StringBuilder cmd = new StringBuilder();
            // The command comes from DAL.ObjectCommand and gets its text afterwards;
            // Gerenciador.ListT runs it instead of DbHelper.
            IDbCommand IDbComand = DAL.ObjectCommand();

            cmd.Append("Select ");
            cmd.Append("NC.ChaveNFE,NC.NumLanc,NC.CodPessoa,NC.CodEmpresa, ");
            cmd.Append("NC.SerieNF,NC.NumNF,NC.SerieNF,NC.DataEmissao, ");
            cmd.Append("NC.DataLanc,NC.HoraLanc,NC.ValorProd, ");
            cmd.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms, NC.ValorFCP ,");
            cmd.Append("NC.ValorBCSubstTrib, NC.ValorIcmsSubstTrib, ");
            cmd.Append("NC.InfAdicionais,CC.Nome as NomePessoa,NC.Status, ");
            cmd.Append("NC.NumProtAut,NC.InfProtAut,NC.NumProtCanc, ");
            cmd.Append("NC.InfProtCanc,NC.NumRecEnvLote,NC.SignatureAut, ");
            cmd.Append("NC.ValorPis,NC.ValorCofins,NC.ValorIpi, ");
            cmd.Append("NC.NatOperacao,NC.TipoNF,InfAdicionais,NC.CodNatOper, ");
            cmd.Append("NC.DataHoraRecAut,NC.MotivoCancelamento,NC.DevDocRef ");
            cmd.Append("From NFSaidaCab NC ");
            cmd.Append("Inner Join Pessoa CC ");
            cmd.Append("On NC.CodPessoa = CC.CodPessoa ");
            cmd.Append("Order By CC.Nome,NC.DataEmissao ");


            IDbComand.CommandText = cmd.ToString();

            return Gerenciador.ListT<NFSaidaCab>(IDbComand);
        }

        /// <summary>
        /// numNF and nomePessoa go into LIKE comparisons, so callers pass patterns; for example "%"
        /// matches every number or name.
        /// </summary>
        public static List<NFSaidaCab> ConsultaNFe(DateTime dataInicial, DateTime dataFinal, Int32 codEmpresa, String numNF, String nomePessoa)
        {
            StringBuilder cmd = new StringBuilder();

            cmd.Append("Select ");
            cmd.Append("NC.ChaveNFE,NC.NumLanc,NC.CodPessoa,NC.CodEmpresa, ");
            cmd.Append("NC.SerieNF,NC.NumNF,NC.SerieNF,NC.DataEmissao, ");
            cmd.Append("NC.DataLanc,NC.HoraLanc,NC.ValorProd, ");
            cmd.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms, NC.ValorFCP, ");
            cmd.Append("NC.ValorBCSubstTrib, NC.ValorIcmsSubstTrib, ");
            cmd.Append("NC.InfAdicionais,CC.Nome as NomePessoa,NC.Status, ");
            cmd.Append("NC.NumProtAut,NC.InfProtAut,NC.NumProtCanc, ");
            cmd.Append("NC.InfProtCanc,NC.NumRecEnvLote,NC.SignatureAut, ");
            cmd.Append("NC.ValorPis,NC.ValorCofins,NC.ValorIpi,NC.ValorOutro,");
            cmd.Append("NC.NatOperacao,NC.TipoNF,InfAdicionais,NC.CodNatOper,");
            cmd.Append("NC.DataHoraRecAut,NC.MotivoCancelamento,NC.DevDocRef,EM.RazaoSocial NomeEmpresa,NC.EstacaoLanc ");
            cmd.Append("From DETNEW..NFSaidaCab NC ");
            cmd.Append("Inner Join DETNEW..Pessoa CC ");
            cmd.Append("On NC.CodPessoa = CC.CodPessoa ");
            cmd.Append("Inner Join DETNEW..EmpresaNf EM ");
            cmd.Append("On NC.CodEmpresa = EM.CodEmpresa ");
            // Between is inclusive at both ends and compares the full DataEmissao value, without
            // the date cast used in ConsultaNFCe.
            cmd.Append("Where NC.DataEmissao Between @dataInicial And @dataFinal ");
            cmd.Append("And NC.CodEmpresa = @codEmpresa ");
            cmd.Append("And NC.NumNF Like @numNF ");
            cmd.Append("And CC.Nome Like @nomePessoa ");
            cmd.Append("Order By NC.DataEmissao,CC.Nome ");


            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@dataInicial", dataInicial);
            IDbComand.AddParametros("@dataFinal", dataFinal);
            IDbComand.AddParametros("@codEmpresa", codEmpresa);
            IDbComand.AddParametros("@numNF", numNF);
            IDbComand.AddParametros("@nomePessoa", nomePessoa);

            return new DbHelper().GetListaObjetos<NFSaidaCab>(IDbComand);

        }

        /// <summary>
        /// Saves a new invoice, then asks the user whether to emit it and records the outcome in
        /// StatusNfe.
        /// </summary>
        public static void Gravar(NFSaidaCab notaCab, List<NFSaidaItens> lstNotaItens)
        {
            DbHelper dbHelper = new DbHelper();

            // The next launch number is the company's highest NumLanc plus one; for example, a
            // highest value of 41 gives 42, and a company with no rows gets COALESCE(NULL,0)+1 =
            // 1.
            notaCab.NumLanc = Convert.ToInt64(dbHelper.ExecuteScalar(DbHelper.CriarComando("SELECT COALESCE(MAX(NumLanc),0)+1 FROM DETNEW..NFSaidaCab WHERE CodEmpresa = " + notaCab.CodEmpresa.ToString())));

            // A null item list becomes an empty one, so the header still saves and the XML step
            // receives a list.
            if (lstNotaItens == null)
                lstNotaItens = new List<NFSaidaItens>();

            // Each item gets the header's Status, NumNF, NumLanc and CodEmpresa, so the item rows
            // carry the same keys as the header.
            foreach (var item in lstNotaItens)
            {
                item.Status = notaCab.Status;
                item.NumNF = notaCab.NumNF;
                item.NumLanc = notaCab.NumLanc;
                item.CodEmpresa = notaCab.CodEmpresa;
            }

            // The header is written before its items, and both are written before the prompt, so
            // the rows exist whatever the user answers.
            dbHelper.ExecuteNonQueryObjeto(notaCab, default(eTipoPersistencia), eTipoReplicacao.comRetaguarda, null, true);
            dbHelper.ExecuteNonQueryLista(lstNotaItens, default(eTipoPersistencia), eTipoReplicacao.comRetaguarda, null, true);

            // The answer from the dialog is compared with ButoesMensagem.Yes converted to a byte.
            if (Geral.Geral.Message.Show("Deseja emitir nfe para esse lancamento??", TipoMensagem.Question, Mensagem.Question) == Convert.ToByte(ButoesMensagem.Yes))
            {
                // For items whose CodBarra, read as a number, equals CodProduto, CodBarra is set
                // to "0" before the XML is built; CodBarra must be numeric text here, or
                // Convert.ToInt64 throws.
                lstNotaItens.UpdateAll(i => Convert.ToInt64(i.CodBarra) == i.CodProduto, b => b.CodBarra = "0");

                // CreateXml gets the header, the company loaded by its code, the person loaded by
                // CodPessoa, the items and an empty lot list; its boolean result picks the
                // StatusNfe written next.
                if (PortalCreateXml.CreateXml(notaCab, EmpresaNf.GetFindEmpresa(notaCab.CodEmpresa), Pessoa.Buscar(notaCab.CodPessoa), lstNotaItens, new List<NFBaseItensLote>()) == false)
                {
                    Geral.Geral.Message.Show("Houve algum problema na geração da nfe, tente novamente mais tarde.", TipoMensagem.Exclamation);
                    // A failed generation is marked 'E', and this update is replicated with
                    // comRetaguarda.
                    dbHelper.ExecuteNonQuery(DbHelper.CriarComando("UPDATE DETNEW..NFSaidaCab set StatusNfe ='E' where CodEmpresa = " + notaCab.CodEmpresa.ToString() + " AND NumLanc=" + notaCab.NumLanc.ToString()), eTipoReplicacao.comRetaguarda);
                }
                else
                {
                  // Success is marked 'F'; this call passes no replication type.
                  dbHelper.ExecuteNonQuery(DbHelper.CriarComando("UPDATE DETNEW..NFSaidaCab set StatusNfe ='F' where CodEmpresa = " + notaCab.CodEmpresa.ToString() + " AND NumLanc=" + notaCab.NumLanc.ToString()));
                }
            }
            else
            {
                // Declining emission marks the launch 'N'.
                dbHelper.ExecuteNonQuery(DbHelper.CriarComando("UPDATE DETNEW..NFSaidaCab set StatusNfe ='N' where CodEmpresa = " + notaCab.CodEmpresa.ToString() + " AND NumLanc=" + notaCab.NumLanc.ToString()), eTipoReplicacao.comRetaguarda);
            }
        }

        /// <summary>
        /// Metodo responsável por alterar a nota, tanto pelo launcher como pela origem administrador
        /// </summary>
        public static int AlterarNF(NFSaidaCab notaCab, List<NFSaidaItens> LstNotaItens, NFeTransporte transporte, List<NfSaidaProdLotes> LstNotaLotes, bool origemAdm)
        {
            #region [varrer LstNotaItens]

            // Replaces an existing invoice: it stamps the header keys onto items and their lots,
            // deletes the stored rows, and inserts the new ones.
            foreach (NFSaidaItens notaItens in LstNotaItens)
            {
                notaItens.Status = notaCab.Status;
                notaItens.NumNF = notaCab.NumNF;
                notaItens.NumLanc = notaCab.NumLanc;
                notaItens.CodEmpresa = notaCab.CodEmpresa;
                notaItens.ChaveNFE = notaCab.ChaveNFE;
                notaItens.TipoNF = notaCab.TipoNF;
                notaItens.TipoNota = notaCab.TipoNF;
                // For CodNatOper 2, 6 or 7, PIS and COFINS on each item are cleared: rates, bases
                // and values become 0 and both CSTs become "07".
                if (notaCab.CodNatOper == 2 || notaCab.CodNatOper == 6 || notaCab.CodNatOper == 7)
                {
                    notaItens.PisAliquota = 0;
                    notaItens.PisBaseCalculo = 0;
                    notaItens.PisCST = "07";
                    notaItens.PisCST = "07";
                    notaItens.PisValor = 0;
                    notaItens.CofinsAliquota = 0;
                    notaItens.CofinsBaseCalculo = 0;
                    notaItens.CofinsCST = "07";
                    notaItens.CofinsCST = "07";
                    notaItens.CofinsValor = 0;
                }

                // A null ProdLotes becomes an empty list, so the inner loop can run over it.
                if (notaItens.ProdLotes == null)
                    notaItens.ProdLotes = new List<NfSaidaProdLotes>();

                foreach (NfSaidaProdLotes lotes in notaItens.ProdLotes)
                {
                    lotes.NumNF = notaCab.NumNF;
                    lotes.NumLanc = notaCab.NumLanc;
                    lotes.CodEmpresa = notaCab.CodEmpresa;
                    lotes.ChaveNFE = notaCab.ChaveNFE;
                }
            }

            #endregion [varrer LstNotaItens]

            int retorno = 0;

            DbHelper dbHelper = new DbHelper();

            // transporte and LstNotaLotes are used without null checks, so callers must pass
            // objects, even if empty.
            transporte.CodEmpresa = notaCab.CodEmpresa;
            transporte.ChaveNFe = notaCab.ChaveNFE;
            transporte.NumLanc = notaCab.NumLanc;

            // The four deletes match on NumLanc and CodEmpresa only. With origemAdm, replication
            // is somenteSincronizadores, limited to this company; without it, comRetaguarda with
            // no company list. Every write below follows the same rule.
            retorno = dbHelper.ExecuteNonQuery(
                DbHelper.CriarComando(String.Format("Delete from DETNEW..NFSaidaCab Where NumLanc = {0} and CodEmpresa = {1};", notaCab.NumLanc, notaCab.CodEmpresa)), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);
            retorno += dbHelper.ExecuteNonQuery(
                DbHelper.CriarComando(String.Format("Delete from DETNEW..NFSaidaItens Where NumLanc = {0} and CodEmpresa = {1};", notaCab.NumLanc, notaCab.CodEmpresa)), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);
            retorno += dbHelper.ExecuteNonQuery(
                    DbHelper.CriarComando(String.Format("Delete from DETNEW..NfSaidaProdLotes Where NumLanc = {0} and CodEmpresa = {1};", notaCab.NumLanc, notaCab.CodEmpresa)), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            retorno += dbHelper.ExecuteNonQuery(
                DbHelper.CriarComando(String.Format("Delete From DETNEW..NFeTransporte Where CodEmpresa = {0} And NumLanc = {1};", notaCab.CodEmpresa, notaCab.NumLanc)), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            // The rows are reinserted in this order: transport, header, items, then lots.
            retorno += dbHelper.ExecuteNonQueryObjeto(transporte, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            retorno += dbHelper.ExecuteNonQueryObjeto(notaCab, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            retorno += dbHelper.ExecuteNonQueryLista(LstNotaItens, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            // Only the LstNotaLotes argument is inserted; lots attached to the items were given
            // keys above but are not written by this method.
            if (LstNotaLotes.Count > 0)
                retorno += dbHelper.ExecuteNonQueryLista(LstNotaLotes, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            // The return value is the sum of the counts from each delete and insert call.
            return retorno;
        }

        /// <summary>
        /// Método responsável por gravar no banco da empresa a nota gerada nesse computador 
        /// </summary>
        public static int GravarNF(NFSaidaCab notaCab, List<NFSaidaItens> LstNotaItens, NFeTransporte transporte, List<NfSaidaProdLotes> LstNotaLotes, bool origemAdm, Boolean importacao = false)
        {
            #region [varrer LstNotaItens]

            // Inserts a new invoice without deleting first; unlike AlterarNF, it accepts a null
            // transporte and a null LstNotaLotes.
            foreach (NFSaidaItens notaItens in LstNotaItens)
            {
                notaItens.Status = notaCab.Status;
                notaItens.NumNF = notaCab.NumNF;
                notaItens.NumLanc = notaCab.NumLanc;
                notaItens.CodEmpresa = notaCab.CodEmpresa;
                notaItens.ChaveNFE = notaCab.ChaveNFE;
                notaItens.TipoNF = notaCab.TipoNF;
                notaItens.TipoNota = notaCab.TipoNF;

                // On an import, the item PIS/COFINS values are kept as received; otherwise
                // CodNatOper 2, 6 or 7 clears them, as in AlterarNF.
                if (!importacao && (notaCab.CodNatOper == 2 || notaCab.CodNatOper == 6 || notaCab.CodNatOper == 7))
                {
                    notaItens.PisAliquota = 0;
                    notaItens.PisBaseCalculo = 0;
                    notaItens.PisCST = "07";
                    notaItens.PisCST = "07";
                    notaItens.PisValor = 0;
                    notaItens.CofinsAliquota = 0;
                    notaItens.CofinsBaseCalculo = 0;
                    notaItens.CofinsCST = "07";
                    notaItens.CofinsCST = "07";
                    notaItens.CofinsValor = 0;
                }
            }

            #endregion [varrer LstNotaItens]

            // Here the lots come from the separate list argument, not from each item's ProdLotes.
            if (LstNotaLotes != null && LstNotaLotes.Count > 0)
            {
                foreach (NfSaidaProdLotes lotes in LstNotaLotes)
                {
                    lotes.NumNF = notaCab.NumNF;
                    lotes.NumLanc = notaCab.NumLanc;
                    lotes.CodEmpresa = notaCab.CodEmpresa;
                    lotes.ChaveNFE = notaCab.ChaveNFE;
                }
            }

            if (transporte != null)
            {
                transporte.CodEmpresa = notaCab.CodEmpresa;
                transporte.ChaveNFe = notaCab.ChaveNFE;
                transporte.NumLanc = notaCab.NumLanc;
            }

            // This must run before the header insert, because it can change notaCab.CodPessoa.
            if (importacao)
            {
                //SE FOR IMPORTACAO, VERIFICA SE O CLIENTE EXISTE PELO DOC., SE NÃO EXISTIR, O GRAVA.
                VerificaPessoa(notaCab);
            }

            int retorno = 0;

            // The rows are inserted in this order: header, transport (if given), items, then lots
            // (if any). Each call uses its own DbHelper, with the same replication rule as
            // AlterarNF.
            retorno += new DbHelper().ExecuteNonQueryObjeto(notaCab, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            if (transporte != null)
                retorno += new DbHelper().ExecuteNonQueryObjeto(transporte, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            retorno += new DbHelper().ExecuteNonQueryLista(LstNotaItens, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            if (LstNotaLotes != null && LstNotaLotes.Count > 0)
                retorno += new DbHelper().ExecuteNonQueryLista(LstNotaLotes, default(eTipoPersistencia), origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            return retorno;

        }

        /// <summary>
        /// Finds the person by the recipient's Cpf and puts its code on the header; if none is
        /// found, it saves Detinatario and uses the CodPessoa found on it afterwards.
        /// </summary>
        private static void VerificaPessoa(NFSaidaCab notaCab)
        {
            // Because the match uses LIKE, a Cpf with no '%' or '_' matches only that exact value.
            var q22 = DbHelper.CriarComando("select CodPessoa from DETNEW..Pessoa where Cpf like @Cpf");
            q22.AddParametros("@Cpf", notaCab.Detinatario.Cpf);
            DbHelper d = new DbHelper();
            int cd;
            // A missing row makes ExecuteScalar return null, which becomes "" through ?. and ??;
            // TryParse then fails and control goes to the insert branch.
            if (int.TryParse(d.ExecuteScalar(q22)?.ToString() ?? "", out cd))
            {
                notaCab.CodPessoa = cd;
            }
            else
            {
                Pessoa.GravarPessoa(notaCab.Detinatario);
                notaCab.CodPessoa = notaCab.Detinatario.CodPessoa;
            }

        }


        /// <summary>
        /// Metodo que excluirá a nota de saida
        /// </summary>
        /// <param name="notaCab">Recebe um parametro de  NotaCab</param>
        /// <param name="origemAdm">recebe um parametro booleano que irá excluir a nota pela origem do administrador ou não.</param>
        public static int Excluir(NFSaidaCab notaCab, bool origemAdm)
        {
            // Deletes the header, items and transport rows that match all three of ChaveNFe,
            // CodEmpresa and NumLanc, and returns the summed counts.
            int retorno = 0;

            DbHelper dbHelper = new DbHelper();

            // A null ChaveNFE is sent as an empty string, so only rows whose stored key is empty
            // can match.
            IDbCommand cmdCab = DbHelper.CriarComando(String.Format("Delete From DETNEW..NFSaidaCab Where ChaveNFe = @chaveNFe And CodEmpresa = {0} And NumLanc = {1};", notaCab.CodEmpresa, notaCab.NumLanc));
            cmdCab.AddParametros("@chaveNFe", notaCab.ChaveNFE ?? string.Empty);
            retorno = dbHelper.ExecuteNonQuery(
                cmdCab, origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            IDbCommand cmdItens = DbHelper.CriarComando(String.Format("Delete From DETNEW..NFSaidaItens Where ChaveNFe = @chaveNFe And CodEmpresa = {0} And NumLanc = {1};", notaCab.CodEmpresa, notaCab.NumLanc));
            cmdItens.AddParametros("@chaveNFe", notaCab.ChaveNFE ?? string.Empty);
            retorno += dbHelper.ExecuteNonQuery(
                cmdItens, origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            IDbCommand cmdTransporte = DbHelper.CriarComando(String.Format("Delete From DETNEW..NFeTransporte Where ChaveNFe = @chaveNFe And CodEmpresa = {0} And NumLanc = {1};", notaCab.CodEmpresa, notaCab.NumLanc));
            cmdTransporte.AddParametros("@chaveNFe", notaCab.ChaveNFE ?? string.Empty);
            retorno += dbHelper.ExecuteNonQuery(
                cmdTransporte, origemAdm ? eTipoReplicacao.somenteSincronizadores : eTipoReplicacao.comRetaguarda, origemAdm ? new int[] { notaCab.CodEmpresa } : null, true);

            return retorno;
        }

        #endregion Metodos Estaticos

        #region Metodos Estaticos Consultas

        /// <summary>
        /// Metódo para buscar as nfe's por periodo
        /// </summary>
        /// <param name="dataInicial">DateTime de data inicial</param>
        /// <param name="dataFinal">DateTime para data final</param>
        /// <param name="codigoEmpresa">Int32 codigo da empresa</param>
        public static List<NFSaidaCab> Buscar(DateTime dataInicial, DateTime dataFinal, Int32 codigoEmpresa)
        {
            // Filters on DataLanc, the launch date, and not on the emission date; rows are sorted
            // by person name and then DataEmissao.
            StringBuilder cmd = new StringBuilder();
            cmd.Append(StringBuscarCabNFe());
            cmd.Append("Where NC.DataLanc Between @dataInicial And @dataFinal ");
            cmd.Append("And NC.CodEmpresa = @codigoEmpresa ");
            cmd.Append("Order By CC.Nome,NC.DataEmissao ");

            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@dataInicial", dataInicial);
            IDbComand.AddParametros("@dataFinal", dataFinal);
            IDbComand.AddParametros("@codigoEmpresa", codigoEmpresa);

            return Gerenciador.ListT<NFSaidaCab>(IDbComand);
        }

        public static NFSaidaCab Buscar(String chaveNFe)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append(StringBuscarCabNFe());
            // Only headers with Status 'F' are returned; if no row matches, the result is whatever
            // GetObjeto returns for no row.
            cmd.Append("Where NC.ChaveNFe = @chaveNFe And NC.Status = 'F' ");
            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@chaveNFe", chaveNFe);

            return new DbHelper().GetObjeto<NFSaidaCab>(IDbComand);
        }

        public static NFSaidaCab Buscar(Int64 numLanc, Int32 codEmpresa, Int32 codPessoa)
        {
            // Looks up a single header by launch number, company and person, using the shared
            // select text.
            StringBuilder cmd = new StringBuilder();
            cmd.Append(StringBuscarCabNFe());
            cmd.Append("Where NC.NumLanc = @numLanc ");
            cmd.Append("And NC.CodEmpresa = @codEmpresa ");
            cmd.Append("And NC.CodPessoa = @codPessoa ");
            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@numLanc", numLanc);
            IDbComand.AddParametros("@codEmpresa", codEmpresa);
            IDbComand.AddParametros("@codPessoa", codPessoa);

            return new DbHelper().GetObjeto<NFSaidaCab>(IDbComand);
        }

        /// <summary>
        /// Metodo que criará a string básica para a montagem do SQL.
        /// </summary>
        /// <returns>string</returns>
        private static String StringBuscarCabNFe()
        {
            // Returns the shared SELECT with the person join but no WHERE clause; callers append
            // their own "Where ...". Each fragment ends in a space, so the appended text starts a
            // new token.
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Select ");
            cmd.Append("NC.ChaveNFE,NC.NumLanc,NC.CodPessoa,NC.CodEmpresa, ");
            cmd.Append("NC.SerieNF,NC.NumNF,NC.SerieNF,NC.DataEmissao, ");
            cmd.Append("NC.DataLanc,NC.HoraLanc,NC.ValorProd,NC.ValorFCP, ");
            cmd.Append("NC.TotalNF,NC.ValorBCIcms,NC.ValorIcms, ");
            cmd.Append("NC.ValorBCSubstTrib, NC.ValorIcmsSubstTrib, ");
            cmd.Append("NC.InfAdicionais,CC.Nome as NomePessoa,NC.Status, ");
            cmd.Append("NC.NumProtAut,NC.InfProtAut,NC.NumProtCanc, ");
            cmd.Append("NC.InfProtCanc,NC.NumRecEnvLote,NC.SignatureAut, ");
            cmd.Append("NC.ValorPis,NC.ValorCofins,NC.ValorIpi, ");
            cmd.Append("NC.NatOperacao,NC.TipoNF,InfAdicionais,NC.DevDocRef,NC.Status ");
            cmd.Append("From Detnew..NFSaidaCab NC ");
            cmd.Append("Inner Join Detnew..Pessoa CC ");
            cmd.Append("On NC.CodPessoa = CC.CodPessoa ");

            return cmd.ToString();
        }

        /// <summary>
        /// Verificar se existe NFe aberta, caso exita, não gravar.
        /// </summary>
        /// <param name="numNF"> recebe numero da NF</param>
        /// <returns>False ou True</returns>
        public static Boolean ExistNFeAberta(String numNF, int CodEmpresa)
        {
            StringBuilder cmd = new StringBuilder();
            // Counts headers with Status 'A' for the company, leaving out the given number; for
            // example, if one other number is open, the count is 1 and the method returns true.
            cmd.Append("Select Isnull(Count(*),0)  From DETNEW..NFSaidaCab  Where Status = 'A' And NumNF <> @numNF AND CodEmpresa = " + CodEmpresa.ToString());
            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@numNF", numNF);

            int retorno = Convert.ToInt32(new DbHelper().ExecuteScalar(IDbComand));

            return retorno >= 1 ? true : false;
        }

        /// <summary>
        /// Metodo responsável por verificar a proxima nota.
        /// </summary>
        /// <param name="codEmpresa">recebe o parametro do codigo da empresa logado no launcher</param>
        /// <returns>retona um long do proximo lançamento.</returns>
        public static Int64 ProxNumLanc(Int32 codEmpresa)
        {
            // NumLanc is cast to numeric before MAX, so text values are compared by number; a
            // highest value of 99 gives 100, and a company with no rows gives 1.
            StringBuilder cmd = new StringBuilder();
            cmd.Append("SELECT COALESCE(MAX(CAST(NumLanc as numeric)),0)+1 from DETNEW..NFSaidaCab Where CodEmpresa =" + codEmpresa.ToString());

            return Convert.ToInt64(new DbHelper().ExecuteScalar(DbHelper.CriarComando(cmd.ToString())));
        }

        #endregion Metodos Estaticos Consultas

        #region PortalNFE

        /// <summary>
        /// Método  para Montar a chave da NFe, para enviar ao portal.
        /// </summary>
        public static String MontarChaveNFe(NFSaidaCab nfeCab, EmpresaNf emitente, String tipoEmissao = "1")
        {
            // Builds the key by joining fixed-width parts: the UF code, the emission year and
            // month as yyMM, the CNPJ padded to 14, model "55", the series padded to 3, the number
            // padded to 9, the emission type, and NumLanc padded to 8.
            StringBuilder chaveNfe = new StringBuilder();
            chaveNfe.Append(emitente.CodUf.ToString());
            chaveNfe.Append(nfeCab.DataEmissao.ToString("yyMM"));
            chaveNfe.Append(emitente.Cnpj.PadLeft(14, '0'));
            chaveNfe.Append("55"); //Modelo da NFe
            // PadLeft only adds zeros: series "1" becomes "001" and NumLanc 42 becomes "00000042";
            // values longer than their width are not cut, which would make the key longer.
            chaveNfe.Append(nfeCab.SerieNF.PadLeft(3, '0'));
            chaveNfe.Append(nfeCab.NumNF.PadLeft(9, '0'));
            chaveNfe.Append(tipoEmissao);
            chaveNfe.Append(nfeCab.NumLanc.ToString().PadLeft(8, '0'));

            // The ChaveNfe string extension is applied to the joined text before it is returned.
            return chaveNfe.ToString().ChaveNfe();
        }

        /// <summary>
        /// Método responsável por atualizar os retornos gerados pelo php. 
        /// </summary>
        public static void AtualizarRetornosEnvioNFe(String fieldName, String value, String numNF, Int64 numLanc, Int32 codEmpresa)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Update DETNEW..NFSaidaCab Set ");
            // fieldName is placed in the SQL text as given, so it must be a column of the header
            // table; the value itself goes in as a parameter.
            cmd.Append(fieldName + " = @value ");
            cmd.Append("Where NumNF = @numNF ");
            cmd.Append("And NumLanc = @numLanc ");
            cmd.Append("And CodEmpresa = @codEmpresa ");
            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@value", value);
            IDbComand.AddParametros("@numNF", numNF);
            IDbComand.AddParametros("@numLanc", numLanc);
            IDbComand.AddParametros("@codEmpresa", codEmpresa);


            // The update is replicated only through the synchronizers, for this company.
            new DbHelper().ExecuteNonQuery(IDbComand, eTipoReplicacao.somenteSincronizadores, new int[] { codEmpresa }, true);
        }

        /// <summary>
        /// Método responsável por atualizar os retornos gerados pelo php.
        /// </summary>
        public static void AtualizarRetornosEnvioNFe(NFSaidaCab nfCab, List<NFSaidaItens> lstNFItens, Boolean baixaEstoque = true)
        {
            // Collects every write into one command list, so that the header, items, transport,
            // stock and receivable changes are sent in one ExecuteNonQueryListaComandos call.
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Update DETNEW..NFSaidaCab Set ");
            cmd.Append("NumProtAut = @NumProtAut, ");
            cmd.Append("InfProtAut = @InfProtAut, ");
            cmd.Append("SignatureAut = @SignatureAut, ");
            cmd.Append("DataHoraRecAut = @DataHoraRecAut, ");
            cmd.Append("ChaveNFe = @chaveNFe, ");
            cmd.Append("TipoEmissao = @tipoEmissao, ");
            cmd.Append("Status = @Status ");
            cmd.Append("Where NumNF = @numNF ");
            cmd.Append("And NumLanc = @numLanc ");
            cmd.Append("And CodEmpresa = @codEmpresa ");

            List<IDbCommand> lstComando = new List<IDbCommand>();

            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());
            IDbComand.AddParametros("@Status", nfCab.Status);
            IDbComand.AddParametros("@NumProtAut", nfCab.NumProtAut);
            IDbComand.AddParametros("@InfProtAut", nfCab.InfProtAut);
            IDbComand.AddParametros("@SignatureAut", nfCab.SignatureAut);
            IDbComand.AddParametros("@DataHoraRecAut", nfCab.DataHoraRecAut);
            IDbComand.AddParametros("@numNF", nfCab.NumNF);
            IDbComand.AddParametros("@numLanc", nfCab.NumLanc);
            IDbComand.AddParametros("@codEmpresa", nfCab.CodEmpresa);
            IDbComand.AddParametros("@chaveNFe", nfCab.ChaveNFE);
            IDbComand.AddParametros("@tipoEmissao", nfCab.TipoEmissao);
            lstComando.Add(IDbComand);

            cmd = new StringBuilder();
            cmd.Append("Update DETNEW..NFSaidaItens Set ");
            cmd.Append("ChaveNFe = @chaveNFe ");
            cmd.Append("Where NumNF = @numNF ");
            cmd.Append("And NumLanc = @numLanc ");
            cmd.Append("And CodEmpresa = @codEmpresa ");
            IDbCommand IDbComand1 = DbHelper.CriarComando(cmd.ToString());

            IDbComand1.AddParametros("@numNF", nfCab.NumNF);
            IDbComand1.AddParametros("@numLanc", nfCab.NumLanc);
            IDbComand1.AddParametros("@codEmpresa", nfCab.CodEmpresa);
            IDbComand1.AddParametros("@chaveNFe", nfCab.ChaveNFE);
            lstComando.Add(IDbComand1);

            cmd = new StringBuilder();
            // The transport row is matched by NumLanc and CodEmpresa only, because this update has
            // no NumNF condition.
            cmd.Append("Update NFeTransporte Set ");
            cmd.Append("ChaveNFe = @chaveNFe ");
            cmd.Append("Where NumLanc = @numLanc ");
            cmd.Append("And CodEmpresa = @codEmpresa ");
            IDbCommand IDbComand2 = DbHelper.CriarComando(cmd.ToString());

            IDbComand2.AddParametros("@numLanc", nfCab.NumLanc);
            IDbComand2.AddParametros("@codEmpresa", nfCab.CodEmpresa);
            IDbComand2.AddParametros("@chaveNFe", nfCab.ChaveNFE);
            lstComando.Add(IDbComand2);

            // Only these natural-operation codes lead to a stock decrement and a receivable entry.
            List<Int32> notaComEstoque = new List<int>() { 1, 4, 6, 11, 7, 5 };

            // When baixaEstoque is false, neither the stock command nor the receivable command is
            // added, whatever CodNatOper is.
            if(baixaEstoque)
                if (notaComEstoque.Contains(nfCab.CodNatOper))
                {

                    // Stock is reduced only when Status is "F"; in that case code 4 uses the other
                    // quantity formula in CommandBaixaEstoqueNFe.
                    if (nfCab.Status == "F")
                    {
                        lstComando.Add(CommandBaixaEstoqueNFe(lstNFItens, nfCab.CodNatOper == 4));
                    }


                    // The receivable entry is built whenever the code is in the list, even when
                    // Status is not "F". It is a single installment, due 30 days after DataLanc,
                    // with both the total and the net value equal to TotalNF, and ProxNumLanc is
                    // called while the batch is being built.
                    ContasAReceber conta = new ContasAReceber()
                    {
                        Acrescimos = 0,
                        CentroCusto = 100,
                        ChaveNFE = nfCab.ChaveNFE,
                        CodEmpresa = nfCab.CodEmpresa,
                        CodFornecedor = nfCab.CodPessoa,
                        DataCompensacao = null,
                        DataLancamento = nfCab.DataLanc,
                        DataVencimento = nfCab.DataLanc.AddDays(30),
                        Desconto = 0,
                        NumArquivo = 0,
                        NumeroDuplicata = nfCab.NumNF,
                        NumeroLanc = ContasAReceber.ProxNumLanc(),
                        NumParc = 1,
                        Status = "F",
                        Tipo = 0,
                        TipoNota = nfCab.TipoNF,
                        ValorLiquido = nfCab.TotalNF.ToDecimal(),
                        ValorTotal = nfCab.TotalNF.ToDecimal()
                    };
                    lstComando.Add(conta.GerarComando());
                }

            // The whole batch, including the receivable command, is replicated with comRetaguarda.
            new DbHelper().ExecuteNonQueryListaComandos(lstComando, eTipoReplicacao.comRetaguarda);
        }

        /// <summary>
        /// Builds one UPDATE ... FROM statement that joins ProdEstoque to an inline VALUES table of
        /// summed quantities and subtracts them from stock.
        /// </summary>
        private static IDbCommand CommandBaixaEstoqueNFe(List<NFSaidaItens> lstNFItens, Boolean isDevolucaoCompra = false)
        {
            // When this setting is "1", stock is also reduced in QuantLocFisica and the rows are
            // matched by lot.
            Boolean controleEstoquePorLote = ConfiguracaoGeral.W_CONTRESTLOTE == "1";

            StringBuilder SB = new StringBuilder();
            SB.Append("Update PR Set PR.Quantidade = (PR.Quantidade - Tmp.Quantidade) ");

            //CARREGA OS VALORES SOMADOS.
            if (controleEstoquePorLote)
                SB.Append(", PR.QuantLocFisica = (PR.QuantLocFisica - Tmp.Quantidade) ");
            SB.Append("From DETNEW..ProdEstoque PR ");
            SB.Append("Join ( ");
            SB.Append("Values ");

            // Collects the lot rows of every non-null item; each item's ProdLotes must not be null
            // here.
            List<NfSaidaProdLotes> lstItensLotes = new List<NfSaidaProdLotes>();

            if (controleEstoquePorLote)
            {
                lstNFItens.ForEach(lotes =>
                {
                    if (lotes != null)
                    {
                        lstItensLotes.AddRange(lotes.ProdLotes.ToList());
                    }
                });
            }

            // SB1 starts with the shared UPDATE prefix, and one of the two branches then adds the
            // VALUES rows and the join that matches them.
            StringBuilder SB1 = new StringBuilder();
            SB1.Append(SB);

            // If lot control is on but no lot rows are found, the product-level branch below is
            // used, though the prefix still reduces QuantLocFisica.
            if (controleEstoquePorLote && lstItensLotes.Count > 0)
            {
                String pos = String.Empty;
                Int32 count = 0;

                // Lots are summed by company, product and lot number; for example, two lot rows of
                // 2 and 3 for the same key become one row with 5.
                var lstComputadorLotes = lstItensLotes.GroupBy(g => new { g.CodEmpresa, g.CodProduto, g.NumLote })
                    .Select(x => new { x.Key.CodEmpresa, x.Key.CodProduto, x.Key.NumLote, Quantidade = x.Sum(l => (Single)l.QuantLote) }).ToList();

                foreach (var comp in lstComputadorLotes)
                {
                    // Each row but the last is followed by a comma, so the VALUES list ends
                    // without one.
                    count++; pos = count < lstComputadorLotes.Count ? "," : " ";

                    SB1.Append("(");

                    SB1.Append(comp.CodProduto.ToString() + ",");
                    SB1.Append(comp.CodEmpresa.ToString() + ",");
                    // Convert.ToInt32 on a float rounds to the nearest integer, with .5 going to
                    // the even value: 2.5 becomes 2 and 3.5 becomes 4.
                    SB1.Append(Convert.ToInt32(comp.Quantidade).ToString() + ",");
                    // Single quotes in the lot number are doubled so the quoted SQL literal stays
                    // intact.
                    SB1.Append("'" + (comp.NumLote ?? string.Empty).Replace("'", "''") + "'");

                    SB1.Append(")" + pos);
                }
                // Names the inline table's columns, so the join can match on product, company and
                // lot.
                SB1.Append(") Tmp (CodProduto,CodEmpresa,Quantidade,Lote) ");
                SB1.Append("On PR.CodProduto = Tmp.CodProduto ");
                SB1.Append("And PR.CodEmpresa = Tmp.CodEmpresa ");
                SB1.Append("And PR.Lote = Tmp.Lote ");
            }
            else
            {

                String pos = String.Empty;
                Int32 count = 0;

                //NOTAS NORMAIS
                var lstComputador = lstNFItens.GroupBy(g => new { g.CodEmpresa, g.CodProduto })
                    .Select(x => new { x.Key.CodEmpresa, x.Key.CodProduto, Quantidade = x.Sum(l => (Single)(isDevolucaoCompra ? (Single)l.QtdComer * (Single)l.Quantidade : l.Quantidade)) }).ToList();

                foreach (var comp in lstComputador)
                {
                    count++; pos = count < lstComputador.Count ? "," : " ";

                    SB1.Append("(");

                    SB1.Append(comp.CodProduto.ToString() + ",");
                    SB1.Append(comp.CodEmpresa.ToString() + ",");
                    SB1.Append(Convert.ToInt32(comp.Quantidade).ToString());
                    SB1.Append(")" + pos);
                }
                // Names the inline table's columns for the product-level join, which has no lot
                // column.
                SB1.Append(") Tmp (CodProduto,CodEmpresa,Quantidade) ");
                SB1.Append("On PR.CodProduto = Tmp.CodProduto ");
                SB1.Append("And PR.CodEmpresa = Tmp.CodEmpresa ");
            }
                return DbHelper.CriarComando(SB1.ToString());
        }

        /// <summary>
        /// Método responsável por atualizar os retornos gerados pelo php.
        /// </summary>
        public static void AtualizarRetornosCancNFe(NFSaidaCab nfCab, List<NFSaidaItens> lstNFItens)
        {
            // Stores the cancellation protocol and motive, sets Status to 'C', and for some
            // operation codes adds a command that returns stock.
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Update DETNEW..NFSaidaCab Set ");
            cmd.Append("NumProtCanc = @NumProtCanc, ");
            cmd.Append("InfProtCanc = @InfProtCanc, ");
            cmd.Append("MotivoCancelamento = @MotivoCancelamento, ");
            cmd.Append("Status = 'C' ");
            cmd.Append("Where NumNF = @numNF ");
            cmd.Append("And NumLanc = @numLanc ");
            cmd.Append("And CodEmpresa = @codEmpresa ");

            List<IDbCommand> lstComando = new List<IDbCommand>();

            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());
            IDbComand.CommandText = cmd.ToString();
            IDbComand.AddParametros("@NumProtCanc", nfCab.NumProtCanc);
            IDbComand.AddParametros("@InfProtCanc", nfCab.InfProtCanc);
            IDbComand.AddParametros("@MotivoCancelamento", nfCab.MotivoCancelamento);
            IDbComand.AddParametros("@numNF", nfCab.NumNF);
            IDbComand.AddParametros("@numLanc", nfCab.NumLanc);
            IDbComand.AddParametros("@codEmpresa", nfCab.CodEmpresa);
            lstComando.Add(IDbComand);

            // Only codes 4 and 11 put the quantities back; here the plain Quantidade is added,
            // with no QtdComer factor.
            if (nfCab.CodNatOper == 4 || nfCab.CodNatOper == 11)
            {
                String pos = String.Empty;
                Int32 count = 0;

                cmd = new StringBuilder();
                cmd.Append("Update PR Set ");
                cmd.Append("PR.Quantidade = (PR.Quantidade + Tmp.Quantidade) ");
                cmd.Append("From DETNEW..ProdEstoque PR ");
                cmd.Append("Join ( ");
                cmd.Append("Values ");

                // Each item becomes its own VALUES row; items are not grouped by product.
                foreach (var comp in lstNFItens)
                {
                    count++; pos = count < lstNFItens.Count ? "," : " ";

                    cmd.Append("(");

                    cmd.Append(comp.CodProduto.ToString() + ",");
                    cmd.Append(comp.CodEmpresa.ToString() + ",");
                    cmd.Append((Convert.ToInt32(comp.Quantidade)).ToString());
                    cmd.Append(")" + pos);
                }
                cmd.Append(") Tmp (CodProduto,CodEmpresa,Quantidade) ");
                cmd.Append("On PR.CodProduto = Tmp.CodProduto ");
                cmd.Append("And PR.CodEmpresa = Tmp.CodEmpresa ");

                IDbCommand IDbComand1 = DbHelper.CriarComando(cmd.ToString());

                lstComando.Add(IDbComand1);

            }

            // Both commands run in one batch, replicated only through the synchronizers for this
            // company.
            new DbHelper().ExecuteNonQueryListaComandos(lstComando, eTipoReplicacao.somenteSincronizadores, new int[] { nfCab.CodEmpresa }, true);
        }

        /// <summary>
        /// Returns true when at least one header has this key in this company; the table name has
        /// no database prefix, so it resolves in the connection's current database.
        /// </summary>
        public static Boolean ExistNFe(String chaveNFe, Int32 codEmpresa)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Select Isnull(Count(*),0)  ");
            cmd.Append("From NFSaidaCab ");
            cmd.Append("Where ChaveNFe = @chaveNFe ");
            cmd.Append("And CodEmpresa = @codEmpresa ");
            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@chaveNFe", chaveNFe);
            IDbComand.AddParametros("@codEmpresa", codEmpresa);

            Int32 numRegistro = Convert.ToInt32(new DbHelper().ExecuteScalar(IDbComand));
            return numRegistro > 0;

        }

        /// <summary>
        /// The match uses only NumLanc and CodEmpresa, with the same unprefixed table name as the
        /// other ExistNFe.
        /// </summary>
        public static Boolean ExistNFe(Int64 numLanc, Int32 codEmpresa, Int32 codPessoa)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Select Isnull(Count(*),0)  ");
            cmd.Append("From NFSaidaCab ");
            cmd.Append("Where NumLanc = @numLanc ");
            cmd.Append("And CodEmpresa = @codEmpresa ");
            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());

            IDbComand.AddParametros("@numLanc", numLanc);
            IDbComand.AddParametros("@codEmpresa", codEmpresa);
            IDbComand.AddParametros("@codPessoa", codPessoa);
            Int32 numRegistro = Convert.ToInt32(new DbHelper().ExecuteScalar(IDbComand));
            return numRegistro > 0;

        }

        /// <summary>
        /// Método responsável por atualizar a forma de pagamento na nfe
        /// </summary>
        public static void AtualizarFaturaNfe(NFSaidaCab nfCab, String NumLancs)
        {
            // Writes the NumLancs text, or an empty string when it is null, into EstacaoLanc for
            // the row with this number, launch and company.
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Update DETNEW..NFSaidaCab Set EstacaoLanc = @numLancs ");
            cmd.Append("Where NumNF = @numNF ");
            cmd.Append("And NumLanc = " + nfCab.NumLanc.ToString() + " ");
            cmd.Append("And CodEmpresa = " + nfCab.CodEmpresa.ToString());

            IDbCommand IDbComand = DbHelper.CriarComando(cmd.ToString());
            IDbComand.AddParametros("@numLancs", NumLancs ?? string.Empty);
            IDbComand.AddParametros("@numNF", nfCab.NumNF);

            // Replication targets GerenciadorStatico.NumeroLoja, not nfCab.CodEmpresa.
            new DbHelper().ExecuteNonQuery(IDbComand, eTipoReplicacao.somenteSincronizadores, new int[] { DalviZa.GerenciadorStatico.NumeroLoja }, true);
        }

        #endregion PortalNFE

        #region wm

        /// <summary>
        /// Loads one outgoing header by key and company through the base class's BaseQuery, and
        /// returns a new empty NFSaidaCab when no row matches.
        /// </summary>
        public NFSaidaCab GetNFBasePelaChave(string chave, int codEmpresa)
        {
            const string cmd = @" where cab.ChaveNFE = @p0 and cab.CodEmpresa = @p1";
            var dbCmd = DbHelper.CriarComando("");
            dbCmd.AddParametros("@p0", chave);
            dbCmd.AddParametros("@p1", codEmpresa);

            // The base query's [TABELA_NOTA] placeholder is replaced with this table name and the
            // WHERE clause is appended; the query must return columns named pessoa and empresa,
            // which are read below.
            dbCmd.CommandText = BaseQuery.Replace("[TABELA_NOTA]", "NFSaidaCab") + cmd;
            // The using block disposes the reader even when the first row returns from inside the
            // loop.
            using (var dr = new DbHelper().GetDataReader(dbCmd))
            while (dr.Read())
            {
                // Only the first row is read. Status is turned into display text: "F" becomes
                // "Finalizada" and any other value "Aberta".
                return new NFSaidaCab
                {
                    CodEmpresa = dr["CodEmpresa"].ToInt32(),
                    CodPessoa = dr["CodPessoa"].ToInt32(),
                    NomePessoa = dr["pessoa"].ToString(),
                    NomeEmpresa = dr["empresa"].ToString(),
                    ChaveNFE = dr["ChaveNFE"].ToString(),
                    NumLanc = dr["NumLanc"].ToInt64(),
                    NumNF = dr["NumNF"].ToString(),
                    SerieNF = dr["SerieNF"].ToString(),
                    Status = dr["Status"].ToString() == "F"  ? "Finalizada" : "Aberta",
                    DataEmissao = Convert.ToDateTime(dr["DataEmissao"]),
                    DataLanc = Convert.ToDateTime(dr["DataLanc"]),
                };
            }
            // With no match, the caller receives an object holding only the constructor's
            // defaults.
            return new NFSaidaCab();
        }
        #endregion
    }
}
