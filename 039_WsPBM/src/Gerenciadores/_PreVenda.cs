/*
 * Reads and writes pre-sale records by building SQL text and running it through `_Persistencia`.
 * `BuscarPreVenda` and the filtered `PesquisaPreVendas` load the main `PreVenda` row with its
 * optional side rows from the additional, PBM, coupon and prescription tables. They then attach
 * delivery, return and payment-closing data and the products. `GravaPreVenda` either takes a new
 * number or deletes the existing rows, and then re-inserts everything for the current
 * `Statica.CodEmpresa`. Pre-sale and transaction numbers come from counters seeded once from the
 * database maximum and then advanced in memory under locks. Each saved record is also kept in a
 * per-instance list that `ListaPreVendas` hands back.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Linq;
using System.Web;
using System.Web.Caching;
using System.Web.UI;
using System.Xml.Serialization;
using System.Text;
using System.Runtime.Remoting.Contexts;
using System.Management.Instrumentation;
using System.CodeDom;
using System.Web.Routing;
using PBM;
using WsPBM.Gerenciadores;
using System.Security.Cryptography;
using System.Globalization;

namespace WsPBM.Gerenciadores
{
    /// <summary>
    /// Holds no per-request state beyond its own persistence object and the list of records saved
    /// through this instance; the two number counters are static and shared by all instances in the
    /// process.
    /// </summary>
    public class _PreVenda
    {
        /// <summary>
        /// Each instance gets its own `_Persistencia`, so every query below goes through that
        /// object.
        /// </summary>
        public _PreVenda()
        {
            _persistencia = new _Persistencia();
        }

        /// <summary>
        /// Last transaction number handed out by `GetProxNSU`; zero means not yet seeded from the
        /// database, and all access happens under `TravaTransacao`.
        /// </summary>
        private static long NumTransacao;
        /// <summary>
        /// Serialises `GetProxNumero`, so two concurrent saves in this process cannot both read and
        /// bump `Statica.NumProxVenda` to the same value.
        /// </summary>
        private static readonly object TravaNumero = new object();
        private static readonly object TravaTransacao = new object();
        private readonly _Persistencia _persistencia;
        /// <summary>
        /// Filled by `GravaPreVenda` and returned by `ListaPreVendas`; nothing loads it from the
        /// database, so a new instance starts empty.
        /// </summary>
        private readonly List<Autorizacao> PreVendas = new List<Autorizacao>();

        /// <summary>
        /// Doubles every single quote so the value can sit inside a quoted SQL literal, e.g. `a'b`
        /// becomes `a''b`; a null input stays null and is concatenated as empty text.
        /// </summary>
        private static string Sql(string valor)
        {
            return valor?.Replace("'", "''");
        }

        /// <summary>
        /// Turns a comma list into quoted SQL literals: each piece is trimmed of spaces and of
        /// surrounding single quotes, escaped, then re-quoted, so `A, 'B',C` becomes `'A','B','C'`.
        /// Callers must not pass null, since `Split` would throw.
        /// </summary>
        private static string ListaStatus(string status)
        {
            var itens = status.Split(',').Select(s => "'" + Sql(s.Trim().Trim('\'')) + "'");
            return string.Join(",", itens);
        }

        /// <summary>
        /// Returns a fresh empty `Autorizacao` (`Numero` 0) when no row matches the number for the
        /// current company; callers can test `Numero` to tell found from not found.
        /// </summary>
        public Autorizacao BuscarPreVenda(long numero)
        {
            Autorizacao Aut = new Autorizacao();
            DadosEntrega entrega = null;
            try
            {
                 // The delivery, return and closing lookups each sit in an empty catch, so a
                 // failure leaves that part null. With no matching row they return an empty object
                 // or list instead, so null here means the lookup threw.
                 entrega = GetEntregas(numero, Statica.CodEmpresa);
            }
            catch
            {

            }
            DadosDevolucao devolucao = null;
            try
            {
                devolucao = GetDevolucao(numero, Statica.CodEmpresa);
            }
            catch
            {

            }
            List<DadosFechamento> fechamentos = null;

            try
            {
                fechamentos = GetFechamentos(numero, Statica.CodEmpresa);
            }
            catch
            {

            }
            // Fields below are read by column position, so this select list and the `GetValue`
            // indexes must change together. The LEFT JOINs make every side-table column DBNull
            // when its row is missing, and if a join yields several rows only the first is read.
            var DadosPV = _persistencia.ExeculteReader($@"select Prevenda.NumPrevenda,Prevenda.NumCartao,Prevenda.NumVendedor,Prevenda.CodPessoa,Prevenda.NomePessoa,Prevenda.status, PrevendaIadicio.NumCupom,PrevendaIadicio.NumCartao,PrevendaIadicio.NSU,PrevendaIadicio.Pdv,PrevendaPBM.CodPrograma,PrevendaPBM.CodConvenio,PrevendaPBM.NumCartao,Prevenda.NumInter,PrevendaReceita.Uf,PrevendaReceita.NumRegistro,PrevendaReceita.Data,Prevenda.Receita,Prevenda.Gerente,PrevendaIadicio.NumChave, 
                    PrevendaIadicio.NumTrans from PreVenda   
                    LEFT JOIN PreVendaIAdicio on PreVendaIAdicio.NumPrevenda = Prevenda.NumPrevenda and PreVendaIAdicio.CodEmpresa = PreVenda.CodEmpresa 
                    LEFT JOIN PreVendaPBM on PreVendaPBM.NumPrevenda = Prevenda.NumPrevenda and PreVendaPBM.CodEmpresa = PreVenda.CodEmpresa 
                    LEFT JOIN PreVendaCupom on PreVendaCupom.NumPrevenda = Prevenda.NumPrevenda and PreVendaCupom.CodEmpresa = PreVenda.CodEmpresa 
                    LEFT JOIN PreVendaReceita on PreVendaReceita.NumPrevenda = Prevenda.NumPrevenda and PreVendaReceita.CodEmpresa = PreVenda.CodEmpresa 
                    WHERE Prevenda.CodEmpresa = {Statica.CodEmpresa}  AND Prevenda.NumPrevenda = {numero}");

            // Disposing through using closes the reader on every path, including the early return
            // for a missing record.
            using (DadosPV)
            {
            // On this early return `Entrega`, `Devolucao` and `Fechamento` stay unset even though
            // their lookups already ran.
            if (!DadosPV.HasRows)
                return Aut;
            DadosPV.Read();
            // The main-table columns go straight through `Convert.ToInt32`, which throws on
            // DBNull, so these columns must hold values.
            Aut.Numero = Convert.ToInt32(DadosPV.GetValue(0));
            Aut.NumCartaoPV = Convert.ToInt32(DadosPV.GetValue(1));
            Aut.NumVendedorPv = Convert.ToInt32(DadosPV.GetValue(2));
            Aut.CodCliPV = Convert.ToInt32(DadosPV.GetValue(3));
            Aut.NomePac = Convert.ToString(DadosPV.GetValue(4));
            Aut.Status = Convert.ToString(DadosPV.GetValue(5));
            // Prefixing `"0"` turns a DBNull side column into `"0"` and thus 0, while a real value
            // keeps its number, e.g. `"0"+"123"` parses as 123.
            Aut.NumCupom = Convert.ToInt32("0" + DadosPV.GetValue(6));
            Aut.NumCartao = Convert.ToString(DadosPV.GetValue(7));
            Aut.NSU = Convert.ToString(DadosPV.GetValue(8));
            Aut.PDV = Convert.ToInt32("0" + DadosPV.GetValue(9));
            Aut.CodPBM = Convert.ToInt32("0" + DadosPV.GetValue(10));
            Aut.CodConvenio = Convert.ToString(DadosPV.GetValue(11));
            Aut.NumTransInter = Convert.ToInt64("0" + DadosPV.GetValue(13));
            Aut.UfCrm = Convert.ToString(DadosPV.GetValue(14));
            Aut.Crm = Convert.ToInt32("0" + DadosPV.GetValue(15));
            // DBNull converts to an empty string, so a missing prescription row leaves
            // `DataReceita` at its default instead of failing the date conversion.
            if (!string.IsNullOrEmpty(Convert.ToString(DadosPV.GetValue(16))))
                Aut.DataReceita = Convert.ToDateTime(DadosPV.GetValue(16));
            Aut.Receita = Convert.ToString(DadosPV.GetValue(17));
            Aut.Gerente = Convert.ToString(DadosPV.GetValue(18));
            Aut.NumChave = Convert.ToString(DadosPV.GetValue(19))??"";
            var _prod = new _Produtos();
            Aut.Produtos = _prod.BuscaProdPreVenda(numero);
            // The convenio object is looked up only when a PBM program code is present; otherwise
            // `Convenio` is left as it was.
            if (Aut.CodPBM > 0)
                Aut.Convenio = PBM._Geral.BuscaConvenio(Aut.CodPBM, Aut.CodConvenio);
            // `NumTrans` uses an explicit DBNull test instead of the `"0"` prefix; either way a
            // missing additional row yields 0.
            Aut.NumTrans = !DadosPV.IsDBNull(20) ? Convert.ToInt32(DadosPV.GetValue(20)) : 0;
            }
            Aut.Entrega = entrega;
            Aut.Devolucao = devolucao;
            Aut.Fechamento = fechamentos;
            // Only PBM program 1 gets authorised quantities computed; every other program code
            // returns the products as stored.
            if (Aut.CodPBM != 1)
                return Aut;
            for (var x = 0; x < Aut.Produtos.Count; x++)
            {
                var item = Aut.Produtos[x];
                // The authorised quantity is units times pack size, e.g. `Quantidade` 2 and
                // `QuantEmb` 10 give `QuantAut` 20.
                item.QuantAut = item.Quantidade * item.QuantEmb;
                // Writing the element back keeps the change even when the element type is a value
                // type, where `item` would be a copy.
                Aut.Produtos[x] = item;
            }
            return Aut;
        }

        /// <summary>
        /// Returns a blank `DadosEntrega` when no row exists and reads only the first row. The
        /// typed getters need a non-NULL value whose stored type matches, and anything else throws
        /// to the caller.
        /// </summary>
        public DadosEntrega GetEntregas(long prevenda, int loja)
        {
            var reader =
                _persistencia.ExeculteReader(
                    $@"SELECT [NumPrevenda],[CodLoja], [Contato], [Telefone], [Endereco], [Bairro], [Cidade], [CodFormPagamento], [TaxaEntrega], [TrocoPara], [Trocado]  FROM DETNEW..[DadosEntrega] WHERE NumPrevenda = {prevenda} AND CodLoja = {loja}");
            var entrega = new DadosEntrega();
            using (reader)
            {
            // Returning from inside the using still disposes the reader.
            if (!reader.HasRows) return entrega;
            reader.Read();
            entrega.NumPrevenda = reader.GetInt64(0);
            entrega.CodLoja = reader.GetInt32(1);
            entrega.Contato = reader.GetString(2);
            entrega.Telefone = reader.GetString(3);
            entrega.Endereco = reader.GetString(4);
            entrega.Bairro = reader.GetString(5);
            entrega.Cidade = reader.GetInt32(6);
            entrega.CodFormaPagto = reader.GetInt32(7);
            entrega.TaxaEntrega = reader.GetDecimal(8);
            entrega.TrocoP = reader.GetDecimal(9);
            entrega.Trocado = reader.GetBoolean(10);
            return entrega;
            }

        }
        /// <summary>
        /// Same pattern as `GetEntregas` for the return record keyed by pre-sale and company: blank
        /// object when absent, exception on NULL or mismatched column types.
        /// </summary>
        public DadosDevolucao GetDevolucao(long prevenda, int loja)
        {
            var reader =
                _persistencia.ExeculteReader(
                    $@"SELECT [NumPreVenda] ,[CodEmpresa] ,[IsDevolucao] ,[CodVendedor] ,[Valor] FROM DETNEW..[DadosDevolucao] WHERE NumPreVenda = {prevenda} and CodEmpresa = {loja};");
            var devolucao = new DadosDevolucao();
            using (reader)
            {
            if (!reader.HasRows) return devolucao;
            reader.Read();
            devolucao.NumPrevenda = reader.GetInt64(0);
            devolucao.CodLoja = reader.GetInt32(1);
            devolucao.IsDevolucao = reader.GetBoolean(2);
            devolucao.CodVendedor = reader.GetInt32(3);
            devolucao.Valor = reader.GetDecimal(4);
            return devolucao;
            }

        }
        /// <summary>
        /// Collects every closing row for the pre-sale and store, one per payment form. The result
        /// is an empty list, never null, when none exist.
        /// </summary>
        public List<DadosFechamento> GetFechamentos(long prevenda, int loja)
        {
            var reader =
                _persistencia.ExeculteReader($@"SELECT [NumPrevenda] ,[CodLoja] ,[CodFormaPagto] ,[Descricao] ,[Valor] FROM DETNEW..[DadosFechamento] WHERE NumPrevenda = {prevenda} and CodLoja = {loja};");
            var fechamentos = new List<DadosFechamento>();
            using (reader)
            {
            if (!reader.HasRows) return fechamentos;
            while (reader.Read())
            {
                fechamentos.Add(new DadosFechamento
                {
                    NumPrevenda = reader.GetInt64(0),
                    CodLoja = reader.GetInt32(1),
                    CodFormaPagto = reader.GetInt32(2),
                    Descricao = reader.GetString(3),
                    Valor = reader.GetDecimal(4)
                });
            }

            return fechamentos;
            }

        }

        /// <summary>
        /// Replaces the delivery row by deleting any row for the same pre-sale and store and then
        /// inserting. Any exception is swallowed and reported as false.
        /// </summary>
        public bool GravaEntrega(DadosEntrega entrega)
        {
            try
            {
                _persistencia.ExeculteNoQuery($"DELETE FROM [DETNEW]..[DadosEntrega] WHERE NumPrevenda = {entrega.NumPrevenda} AND CodLoja = {entrega.CodLoja}");
                // The decimals are formatted with `InvariantCulture` so a fee of 5.50 is written
                // as `5.50`; a comma-decimal culture would produce `5,50`, which the VALUES list
                // would split into two values. `Trocado` becomes `'True'` or `'False'`, which SQL
                // Server converts to bit.
                _persistencia.ExeculteNoQuery($"INSERT INTO [DETNEW]..[DadosEntrega] ([NumPrevenda] ,[CodLoja] ,[Contato] ,[Telefone] ,[Endereco] ,[Bairro] ,[Cidade] ,[CodFormPagamento] ,[TaxaEntrega] ,[TrocoPara],Trocado) VALUES ({entrega.NumPrevenda} ,{entrega.CodLoja} ,'{Sql(entrega.Contato)}','{Sql(entrega.Telefone)}' ,'{Sql(entrega.Endereco)}' ,'{Sql(entrega.Bairro)}' ,{entrega.Cidade} ,{entrega.CodFormaPagto}, {entrega.TaxaEntrega.ToString(CultureInfo.InvariantCulture)}, {entrega.TrocoP.ToString(CultureInfo.InvariantCulture)}, '{entrega.Trocado}');");

                return true;
            }
            catch
            {
                return false;
            }

        }
        /// <summary>
        /// Delete-then-insert keyed by pre-sale and company; the two statements run separately, so
        /// an insert failure after the delete leaves no row and returns false.
        /// </summary>
        public bool GravaDevolucao(DadosDevolucao devolucao)
        {
            try
            {
                _persistencia.ExeculteNoQuery($"DELETE FROM [DETNEW]..[DadosDevolucao] WHERE NumPreVenda = {devolucao.NumPrevenda} and CodEmpresa = {devolucao.CodLoja}");
                // `IsDevolucao` is written as the text `'True'` or `'False'`, and `Valor` uses
                // invariant formatting for the same decimal-point reason as in `GravaEntrega`.
                _persistencia.ExeculteNoQuery($"INSERT INTO [DETNEW]..[DadosDevolucao] ([NumPrevenda] ,[CodEmpresa] ,[IsDevolucao] ,[CodVendedor] ,[Valor]) VALUES ({devolucao.NumPrevenda} ,{devolucao.CodLoja} ,'{devolucao.IsDevolucao}',{devolucao.CodVendedor} ,{devolucao.Valor.ToString(CultureInfo.InvariantCulture)})");

                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Each closing line is replaced by its key of pre-sale, store and payment form, so payment
        /// forms absent from the list keep their stored rows. An empty list writes nothing and
        /// returns true, and a null list or any failing statement returns false with earlier lines
        /// already written.
        /// </summary>
        public bool GravaFechamento(List<DadosFechamento> fechamentos)
        {
            try
            {
                foreach (var fechamento in fechamentos)
                {
                    _persistencia.ExeculteNoQuery(
                        $"DELETE FROM DETNEW..DadosFechamento WHERE NumPrevenda = {fechamento.NumPrevenda} AND CodLoja = {fechamento.CodLoja} AND CodFormaPagto = {fechamento.CodFormaPagto};");
                    _persistencia.ExeculteNoQuery($"INSERT INTO DETNEW..DadosFechamento ([NumPrevenda],[CodLoja],[CodFormaPagto],[Descricao],[Valor]) VALUES ({fechamento.NumPrevenda}, {fechamento.CodLoja}, {fechamento.CodFormaPagto}, '{Sql(fechamento.Descricao)}',{fechamento.Valor.ToString(CultureInfo.InvariantCulture)})");
                }
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// `Numero` 0 marks a new record that receives a number; any other value is treated as
        /// existing, and all its rows are deleted and then rewritten. Returns the number, or 0 when
        /// no number could be assigned.
        /// </summary>
        public long GravaPreVenda(Autorizacao Aut)
        {
            if (Aut.Numero == 0)
            {
                try
                {
                    // A failure to get the next number is swallowed, and `Numero` stays 0, so the
                    // check below ends the save without writing anything.
                    Aut.Numero = GetProxNumero();
                }
                catch
                {
                }
                if (Aut.Numero <= 0)
                    return 0;
                // A new record keeps status `O`; every other status becomes `A`, so new records
                // never start as `B`, `C`, `L` or `D`.
                if (Aut.Status != "O")
                    Aut.Status = "A";
            }
            else
            {
                // The placeholders `[Numero]` and `[CodEmpresa]` are swapped in by plain text
                // replacement, clearing the main, additional, PBM, prescription and coupon rows in
                // one batch before the inserts below.
                var command = @"DELETE FROM DETNEW..PreVenda Where Prevenda.NumPrevenda =[Numero] AND Prevenda.CodEmpresa = [CodEmpresa];DELETE FROM DETNEW..PreVendaIAdicio WHERE NumPrevenda =[Numero] AND CodEmpresa = [CodEmpresa];DELETE FROM DETNEW..PreVendaPBM WHERE NumPrevenda =[Numero] AND CodEmpresa = [CodEmpresa];DELETE FROM DETNEW..PreVendaReceita WHERE NumPrevenda =[Numero] AND CodEmpresa = [CodEmpresa];DELETE FROM DETNEW..PrevendaCupom Where NumPrevenda =[Numero] AND CodEmpresa = [CodEmpresa];";
                _persistencia.ExeculteNoQuery(command.Replace("[Numero]", Aut.Numero+"").Replace("[CodEmpresa]", Statica.CodEmpresa+""));
            }
            // Statuses outside `B`, `C`, `L`, `D` and `O` are forced to `A`. The non-short-circuit
            // `&` evaluates every comparison but gives the same result as `&&`.
            if (Aut.Status != "B" & Aut.Status != "C" & Aut.Status != "L" & Aut.Status != "D" & Aut.Status != "O")
                Aut.Status = "A";
            // The save time is formatted day-first and the batch starts with `SET DATEFORMAT DMY`,
            // so SQL Server reads the day and month in that order regardless of the session's
            // language.
            _persistencia.ExeculteNoQuery("SET DATEFORMAT DMY;" + "INSERT INTO DETNEW..PreVenda(CodEmpresa,NumPrevenda,NumCartao,NumVendedor,CodPessoa,NomePessoa,status,NumInter,Data,Receita,Gerente,UsrAprovou, NumDAV) VALUES(" +
                                      Statica.CodEmpresa + "," + Aut.Numero + "," + Aut.NumCartaoPV +
                                      "," + Aut.NumVendedorPv + "," + Aut.CodCliPV + ",'" + Sql(Aut.NomePac) + "','" +
                                      Sql(Aut.Status) + "'," + Aut.NumTransInter + ",'" +
                                      DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") +
                                      "','" + Sql(Aut.Receita) + "','" + Sql(Aut.Gerente) + "','"+Sql(Aut.UsrAprovou)+"',"+Aut.NumDav+")");
            // The additional and PBM rows exist only for records with a PBM program. `NumCartao`
            // and `NSU` must be non-null here, because `Trim` on null throws after the `PreVenda`
            // row is already inserted.
            if (Aut.CodPBM > 0)
            {
                // Each of these values is written as text with a leading zero, e.g. `NumCupom` 123
                // is stored as `'0123'` and an `NSU` of ` 45 ` as `'045'`.
                _persistencia.ExeculteNoQuery("INSERT INTO DETNEW..PreVendaIAdicio(CodEmpresa,NumPrevenda,NumCupom,NumCartao,NSU,Pdv,NumTrans) VALUES(" + Statica.CodEmpresa + "," + Aut.Numero + ",'0" +
                                          Aut.NumCupom + "','0" + Sql(Aut.NumCartao.Trim()) + "','0" + Sql(Aut.NSU.Trim()) +
                                          "','0" + Aut.PDV + "','"+Aut.NumTrans+"')");

                // The convenio code is taken from `Convenio?.Codigo`, not from `CodConvenio`, so a
                // record without a loaded `Convenio` stores an empty code.
                _persistencia.ExeculteNoQuery("INSERT INTO DETNEW..PreVendaPBM(CodEmpresa,NumPrevenda,CodPrograma,CodConvenio,NumCartao) VALUES(" + Statica.CodEmpresa + "," + Aut.Numero + ",'0" +
                                          Aut.CodPBM + "','" + Sql(Aut.Convenio?.Codigo) + "','0" + Sql(Aut.NumCartao.Trim()) + "')");
                // The prescription row is written only for PBM records with a positive CRM; its
                // date also goes through `SET DATEFORMAT DMY` for the day-first text.
                if (Aut.Crm > 0)
                {
                    _persistencia.ExeculteNoQuery(
                        "SET DATEFORMAT DMY;" +
                        "INSERT INTO DETNEW..PreVendaReceita(CodEmpresa,NumPrevenda,UF,TipoReg,NumRegistro,Data) VALUES("
                        + Statica.CodEmpresa + "," + Aut.Numero + ",'" + Sql(Aut.UfCrm) + "','CRM','" + Aut.Crm + "','" +
                        Aut.DataReceita.ToString("dd/MM/yyyy") + "')");
                }
                // The coupon row is written for PBM records when a coupon is present; the else
                // branch below does the same for non-PBM records.
                if (!String.IsNullOrEmpty(Aut.Cupom))
                {
                    _persistencia.ExeculteNoQuery("INSERT INTO DETNEW..PreVendaCupom(CodEmpresa,NumPrevenda,Cupom) VALUES(" +
                                              Statica.CodEmpresa + "," + Aut.Numero + ",'" + Sql(Aut.Cupom) + "')");
                }
            }
            else
            {
                if (!String.IsNullOrEmpty(Aut.Cupom))
                {
                    _persistencia.ExeculteNoQuery("INSERT INTO DETNEW..PreVendaCupom(CodEmpresa,NumPrevenda,Cupom) VALUES(" +
                                              Statica.CodEmpresa + "," + Aut.Numero + ",'" + Sql(Aut.Cupom) + "')");
                }
            }

            var _prod = new _Produtos();
            // Products are saved after all header rows, using the number assigned or kept above.
            _prod.GravaProdPreVenda(Aut.Numero, Aut.Produtos);

            // The in-memory list holds at most one entry per number: a re-save replaces the
            // earlier object with the caller's current instance.
            var index = PreVendas.FindIndex(i => i.Numero == Aut.Numero);
            if (index >= 0)
            {
                PreVendas[index] = Aut;
            }
            else
            {
                PreVendas.Add(Aut);
            }
            return Aut.Numero;

        }
        /// <summary>
        /// On first use, seeds the shared counter with the highest `NumPrevenda` in `PreVenda` plus
        /// one, across all companies, and increments it in memory afterwards. For example, a stored
        /// maximum of 150 gives 151, then 152; an empty table gives 1.
        /// </summary>
        private long GetProxNumero()
        {
            lock (TravaNumero)
            {
            // Zero doubles as the not-yet-seeded marker, so seeding happens again whenever
            // `Statica.NumProxVenda` is set back to 0.
            if (Statica.NumProxVenda == 0)
            {
                Statica.NumProxVenda =
                    Convert.ToInt64(
                        _persistencia.ExeculteScalar("SELECT COALESCE(MAX(NumPrevenda),0)+1 FROM DETNEW..PreVenda"));
            }
            else
            {
                Statica.NumProxVenda++;
            }
            return Statica.NumProxVenda;
            }
        }
        /// <summary>
        /// Seeds from the highest stored `NumInter` and always increments before returning, so the
        /// first value is that maximum plus one, e.g. 1 for an empty table; later calls continue
        /// from memory.
        /// </summary>
        public long GetProxNSU()
        {
            lock (TravaTransacao)
            {
            if (NumTransacao == 0)
            {
                NumTransacao =
                    Convert.ToInt64(
                        _persistencia.ExeculteScalar("SELECT COALESCE(MAX(NumInter),0) FROM DETNEW..PreVenda"));
            }

            NumTransacao++;
            return NumTransacao;
            }

        }
        /// <summary>
        /// Lists every pre-sale of the current company, newest number first, with header fields and
        /// the card from the additional table only. No side tables or products are loaded.
        /// </summary>
        public List<Autorizacao> PesquisaPreVendas()
        {
            var Autss = new List<Autorizacao>();
            var DadosPV =
                _persistencia.ExeculteReader($@"select Prevenda.NumPrevenda,Prevenda.NumCartao,Prevenda.NumVendedor,Prevenda.CodPEssoa,Prevenda.NomePessoa,Prevenda.status,PrevendaIadicio.NumCartao  from PreVenda left join PrevendaIadicio on PrevendaIadicio.NumPrevenda = Prevenda.NumPrevenda and PrevendaIadicio.CodEmpresa = Prevenda.CodEmpresa WHERE Prevenda.CodEmpresa = {Statica.CodEmpresa}  Order by Prevenda.NumPrevenda desc");
            // The reader is closed explicitly after the loop instead of through using.
            while (DadosPV.Read())
            {
                var Aut = new Autorizacao();
                Aut.Numero = Convert.ToInt32(DadosPV.GetValue(0));
                Aut.NumCartaoPV = Convert.ToInt32(DadosPV.GetValue(1));
                Aut.NumVendedorPv = Convert.ToInt32(DadosPV.GetValue(2));
                Aut.CodCliPV = Convert.ToInt32(DadosPV.GetValue(3));
                Aut.NomePac = Convert.ToString(DadosPV.GetValue(4));
                Aut.Status = Convert.ToString(DadosPV.GetValue(5));
                Aut.NumCartao = Convert.ToString(DadosPV.GetValue(6));

                Autss.Add(Aut);

            }
            DadosPV.Close();
            return Autss;
        }
        /// <summary>
        /// Filters by company and by save date from the start of `DataIni` to `23:59:59` on
        /// `DataF`, so equal dates cover that whole day. `Status` is an optional comma list turned
        /// into an IN clause by `ListaStatus`.
        /// </summary>
        public List<Autorizacao> PesquisaPreVendas(string Status, DateTime DataIni, DateTime DataF)
        {
            var Autss = new List<Autorizacao>();
            var _num = new StringBuilder();
            var DadosPV =
                _persistencia.ExeculteReader($@"select Prevenda.NumPrevenda,Prevenda.NumCartao,Prevenda.NumVendedor,Prevenda.CodPessoa,Prevenda.NomePessoa,Prevenda.status, PrevendaIadicio.NumCupom,PrevendaIadicio.NumCartao,PrevendaIadicio.NSU,PrevendaIadicio.Pdv,PrevendaPBM.CodPrograma,PrevendaPBM.CodConvenio,PrevendaPBM.NumCartao,Prevenda.NumInter,PrevendaReceita.Uf,PrevendaReceita.NumRegistro,PrevendaReceita.Data,Prevenda.Receita,Prevenda.Data, PrevendaIadicio.NumTrans
                from PreVenda  
                LEFT JOIN PreVendaIAdicio  	on PreVendaIAdicio.NumPrevenda = Prevenda.NumPrevenda and PreVendaIAdicio.CodEmpresa = PreVenda.CodEmpresa  
                LEFT JOIN PreVendaPBM on PreVendaPBM.NumPrevenda = Prevenda.NumPrevenda and PreVendaPBM.CodEmpresa = PreVenda.CodEmpresa  
                LEFT JOIN PreVendaCupom on PreVendaCupom.NumPrevenda = Prevenda.NumPrevenda and PreVendaCupom.CodEmpresa = PreVenda.CodEmpresa  
                LEFT JOIN PreVendaReceita on PreVendaReceita.NumPrevenda = Prevenda.NumPrevenda and PreVendaReceita.CodEmpresa = PreVenda.CodEmpresa  
                WHERE Prevenda.CodEmpresa = {Statica.CodEmpresa}  AND Prevenda.Data between '{DataIni:yyyyMMdd} 00:00:00' AND '{DataF:yyyyMMdd} 23:59:59' {(!string.IsNullOrEmpty(Status) ? " and Status in(" + ListaStatus(Status) + ")" : "")}");
            // Each returned row also triggers the three side-table lookups, so a search over N
            // pre-sales issues about 3N extra queries.
            while (DadosPV.Read())
            {
                var Aut = new Autorizacao();
                Aut.Numero = Convert.ToInt32(DadosPV.GetValue(0));
                Aut.NumCartaoPV = Convert.ToInt32(DadosPV.GetValue(1));
                Aut.NumVendedorPv = Convert.ToInt32(DadosPV.GetValue(2));
                Aut.CodCliPV = Convert.ToInt32(DadosPV.GetValue(3));
                Aut.NomePac = Convert.ToString(DadosPV.GetValue(4));
                Aut.Status = Convert.ToString(DadosPV.GetValue(5));
                Aut.NumCupom = Convert.ToInt32("0" + DadosPV.GetValue(6));
                Aut.NumCartao = Convert.ToString(DadosPV.GetValue(7));
                Aut.NSU = Convert.ToString(DadosPV.GetValue(8));
                Aut.PDV = Convert.ToInt32("0" + DadosPV.GetValue(9));
                Aut.CodPBM = Convert.ToInt32("0" + DadosPV.GetValue(10));
                Aut.CodConvenio = Convert.ToString(DadosPV.GetValue(11));
                Aut.NumTransInter = Convert.ToInt64("0" + DadosPV.GetValue(13));
                Aut.UfCrm = Convert.ToString(DadosPV.GetValue(14));
                Aut.Crm = Convert.ToInt32("0" + DadosPV.GetValue(15));
                // Collects the pre-sale numbers as a comma list so all products can be fetched in
                // one call after the loop.
                _num.Append(Aut.Numero + ",");
                if (!string.IsNullOrEmpty(Convert.ToString(DadosPV.GetValue(16))))
                    Aut.DataReceita = Convert.ToDateTime(DadosPV.GetValue(16));
                Aut.Receita = Convert.ToString(DadosPV.GetValue(17));
                // Starts with an empty product list, so the `AddRange` below has a list to fill
                // for every record.
                Aut.Produtos = new List<ProdAutorizacao>();
                // `Data` goes through `Convert.ToDateTime` without a DBNull check, so the main
                // row's date must be present.
                Aut.Data = Convert.ToDateTime(DadosPV.GetValue(18));
                Aut.NumTrans = !DadosPV.IsDBNull(19) ?  Convert.ToInt32(DadosPV.GetValue(19)) : 0;
                
                DadosEntrega entrega = null;
                try
                {
                    entrega = GetEntregas(Aut.Numero, Statica.CodEmpresa);
                }
                catch
                {

                }
                DadosDevolucao devolucao = null;
                try
                {
                    devolucao = GetDevolucao(Aut.Numero, Statica.CodEmpresa);
                }
                catch
                {

                }
                List<DadosFechamento> fechamentos = null;

                try
                {
                    fechamentos = GetFechamentos(Aut.Numero, Statica.CodEmpresa);
                }
                catch
                {

                }
                Aut.Entrega = entrega;
                Aut.Devolucao = devolucao;
                Aut.Fechamento = fechamentos;

                if (Aut.CodPBM > 0)
                    Aut.Convenio = PBM._Geral.BuscaConvenio(Aut.CodPBM, Aut.CodConvenio);
                Autss.Add(Aut);
            }
            DadosPV.Close();
            // Drops the trailing comma, e.g. `7,9,` becomes `7,9`; with no rows the text becomes
            // `0`, so the product lookup still receives a number.
            if (_num.ToString().Length > 0)
                _num.Remove(_num.Length - 1, 1);
            if (!(_num.Length > 0))
            {
                _num.Append("0");
            }

            var _prod = new _Produtos();
            var _produtos = _prod.BuscaProdPreVenda(_num.ToString());
            foreach (var a in Autss)
            {
                // Products from the single batch are handed to each record by matching
                // `NumPrevenda` to its number.
                a.Produtos.AddRange(_produtos.FindAll(o => o.NumPrevenda == a.Numero));
            }
            // Only program-1 records get `QuantAut` set to units times pack size, matching what
            // `BuscarPreVenda` does for a single record.
            foreach (var Aut in Autss.Where(p => p.CodPBM == 1))
            {
                for (var x = 0; x < Aut.Produtos.Count; x++)
                {
                    var item = Aut.Produtos[x];
                    item.QuantAut = item.Quantidade * item.QuantEmb;
                    Aut.Produtos[x] = item;
                }

            }
            return Autss;
        }

        /// <summary>
        /// Returns the instance's own list object, so changes made by the caller show up in later
        /// calls on this instance.
        /// </summary>
        public List<Autorizacao> ListaPreVendas()
        {
            return PreVendas;
        }
    }
}
