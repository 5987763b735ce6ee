/*
 * Imports an incoming NF-e that has already been parsed into NfeBaseXml as a stock-entry record
 * (lançamento). SetGravarNF drives the flow. It filters out notes that must not be saved, resolves
 * the supplier, and reconciles item totals against the header. It then maps supplier items to
 * internal products and CFOPs, stamps one NumLanc on every row, merges repeated items and lots,
 * and gathers all insert and update commands so they run in a single call. The helpers share the
 * same item and lot objects and change them in place. The call order therefore matters: the next
 * helper reads what the previous one wrote.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Produtos;
using EvveTia.Properties;
using DalviZa;
using DalviZa.Db;
using DalviZa.Util;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;

namespace EvveTia.Classes.XmlNFe
{
    /// <summary>
    /// Stateless apart from ListCommandDb, so each SetGravarNF call works only on the objects it
    /// receives.
    /// </summary>
    public class NfeGravarDb
    {
        public List<IDbCommand> ListCommandDb { get; private set; }
        /// <summary>
        /// Returns 0 when the note is skipped (another store, a return note or a key already
        /// imported), -1 when any item total or ICMS is negative after adjustment, and 1 otherwise.
        /// With gravarDadosBanco false, everything is computed but only the supplier and carrier
        /// inserts done along the way reach the database.
        /// </summary>
        public int SetGravarNF(NfeBaseXml nfeBaseXml, List<Produto> lstProduto, List<CfopVinculoNF> listCFOP, bool gravarDadosBanco = true)
        {
            // Locals alias the parsed objects, so every later change to them also changes
            // nfeBaseXml.
            var pessoaFornec = nfeBaseXml.PessoaFornecedor;
            var nfeCab = nfeBaseXml.NfeCab;
            var nfeItens = nfeBaseXml.NfeItens;
            var nfeLotes = nfeBaseXml.LotesProduto;
            var boletos = nfeBaseXml.Boletos;
            var transporte = nfeBaseXml.Transporte;
            List<ProdCorrelCodBarra> relacoesForn = new List<ProdCorrelCodBarra>();

            // The recipient CNPJ picks the company; only notes addressed to the running store
            // (GerenciadorStatico.NumeroLoja) go on.
            var empresa = EmpresaNf.GetFindCodEmpresa(nfeBaseXml.DestCnpj);//buscar codEmpresa destinatario
            if (empresa != GerenciadorStatico.NumeroLoja) { return 0; }//não grava nfe de outras lojas.
            //notas de devolução não podem ser lançadas como entradas em razão da troca destas pelas mercadorias
            if (empresa == 0 || CultureInfo.InvariantCulture.CompareInfo.IndexOf(nfeBaseXml.NatOperacao, "DEVOLUCAO", CompareOptions.IgnoreCase | CompareOptions.IgnoreNonSpace) >= 0) { return 0; }

            // This writes a new supplier immediately, outside the command list, so that record
            // stays even if the duplicate-key check below returns 0.
            var codFornec = BuscaPessoa(pessoaFornec);
            nfeCab.CodEmpresa = empresa;
            nfeCab.CodPessoa = codFornec;
            // Checked after the supplier is resolved, so a repeated note can still create the
            // supplier record.
            if (NfEntradaCab.GetExistChaveNfe(nfeCab.ChaveNFE)) { return 0; }//não grava se a nota já foi importada para o banco mesmo existindo nota na pasta.

            //Ajustando dados financeiros.
            if (boletos != null)
            {
                // Each installment must carry the destination company and the supplier before
                // NumLanc is stamped on it below.
                foreach (var b in boletos)
                {
                    b.CodEmpresa = empresa;
                    b.CodPessoa = codFornec;
                }
            }

            //validar e atualizar valor total da NF
            AtualizarValidarTotaisItensNF(nfeItens, nfeCab);
            //validar Total ICMS
            if (nfeBaseXml.EmitenteCrt == "1")//Simples Nacional
            {
                // For a Simples Nacional issuer that still reports ICMS, the ICMS base of each
                // item becomes its full total, and the header base becomes the sum of those
                // totals.
                if (nfeItens.Sum(l => l.ValorIcms) > 0)
                {
                    nfeItens.ForEach(l => l.ValorBCIcms = l.TotalItem);
                    nfeCab.ValorBCIcms = nfeItens.Sum(l => l.TotalItem);
                }
            }

            // Correlations are looked up by the supplier code just set on the header, so
            // BuscaPessoa must run first.
            relacoesForn = ProdCorrelCodBarra.BuscaRelacoesCodFornec(nfeCab.CodPessoa);
            CorrelacionarProdutos(nfeItens, relacoesForn, nfeLotes, lstProduto, listCFOP, empresa);

            //CodLnc
            var codLanc = nfeCab.MaxValue("NumLanc");
            var numLanc = string.IsNullOrEmpty(codLanc.ToString())
                ? 1L
                : codLanc.ToString().ToInt32() + 1;
            nfeCab.NumLanc = numLanc;
            // NumLanc is stamped before grouping so that the grouped copies carry it; lots and
            // installments are null-checked because a note may have none.
            nfeItens.ForEach(l => l.NumLanc = numLanc);
            nfeLotes?.ForEach(l => l.NumLanc = numLanc);
            boletos?.ForEach(l => l.NumLanc = numLanc);

            var nfEntradaProdLotes = new List<NfEntradaProdLotes>();
            // nfEntradaProdLotes holds the same lot objects as nfeLotes, so later changes to
            // either list show in both.
            foreach (var item in nfeLotes ?? new List<NfEntradaProdLotes>())
            {
                // The product code comes from the item with the same SeqItem. This relies on
                // CorrelacionarProdutos having filled CodProduto.
                item.CodProduto = nfeItens.Find(m => m.SeqItem == item.SeqItem).CodProduto;
                // Every lot of the same item gets the highest PrecoMaximo among them. For example,
                // lots at 0 and 12.50 both end at 12.50; a negative maximum becomes 0.
                var teste = nfeLotes.Where(m => m.SeqItem == item.SeqItem).Max(m => m.PrecoMaximo);
                item.PrecoMaximo = teste > 0 ? teste : 0;
                nfEntradaProdLotes.Add(item);
            }

            //Agrupando os itens e realizando o rateio
            var lstNfEntradaItens = AgruparItensNF(nfeItens);

            #region CorrecaoDataLote
            List<NfEntradaProdLotes> nfEntradaProdLotesCorrecaoData = null;
            List<NfEntradaProdLotes> nfEntradaProdLotesMedic = new List<NfEntradaProdLotes>();

            //Atualizando a sequência dos lotes conforme os itens agrupados.
            foreach (var item in lstNfEntradaItens)
            {
                // The Select has side effects and ToList forces it to run. Each lot whose barcode
                // and supplier code match a grouped item takes that item's new SeqItem.
                nfeLotes?.Where(c => c.CodBarra == item.CodBarra && c.CodProdFornec == item.CodProdFornec)
                            .Select(c =>
                            {
                                c.SeqItem = item.SeqItem;
                                return c;
                            }).ToList();
            }

            foreach (var item in nfEntradaProdLotes)
            {
                // Finds the first lot with the remapped SeqItem and copies its ANVISA code to the
                // lot, so lots merged under one item share that code.
                item.CodProdAnvisa = nfeLotes.Find(m => m.SeqItem == item.SeqItem).CodProdAnvisa;
                nfEntradaProdLotesMedic.Add(item);
            }

            // Only lots with a lot number are grouped and saved; lots without one are dropped
            // here.
            var listaNfEntradaProdLoteMedicamento = nfEntradaProdLotesMedic.Where(item => item.NumLote != null).ToList();
            if (listaNfEntradaProdLoteMedicamento != null)
            {
                // Returns new lot objects merged by product, lot, supplier code and expiry date.
                // Only this list is saved.
                nfEntradaProdLotesCorrecaoData = AgruparLotesProdutos(listaNfEntradaProdLoteMedicamento, lstNfEntradaItens, nfeCab);
            }

            //Atualizando o preço máximo utilizado na validação dos medicamentos lotes pelo SNGPC.
            foreach (var item in listaNfEntradaProdLoteMedicamento)
            {
                // Copies PrecoMaximo from the lots back to the grouped items with the same barcode
                // and supplier code. When several lots match one item, the last one wins.
                lstNfEntradaItens.Where(c => c.CodBarra == item.CodBarra && c.CodProdFornec == item.CodProdFornec)
                            .Select(c =>
                            {
                                c.PrecoMaximo = item.PrecoMaximo;
                                return c;
                            }).ToList();
            }

            #endregion

            List<IDbCommand> comandos = new List<IDbCommand>();
            // Command order is header, items, lots, product-register updates and then freight. The
            // same order reaches ExecuteNonQueryListaComandos.
            comandos.AddRange(new List<NfEntradaCab> { nfeCab }.GerarListaComandos<NfEntradaCab>());
            comandos.AddRange(lstNfEntradaItens.GerarListaComandos<NfEntradaItens>());
            if (nfEntradaProdLotesCorrecaoData?.Count > 0)
                comandos.AddRange(nfEntradaProdLotesCorrecaoData.GerarListaComandos<NfEntradaProdLotes>());

            // Product updates use the grouped items, so unmatched items (CodProduto 0) change no
            // product.
            comandos.AddRange(AtualizarDadosCadastroProduto(lstNfEntradaItens));
            // May insert a carrier immediately; only the freight row itself joins this batch.
            comandos.AddRange(GravarDadosConhecimentoFrete(transporte, nfeCab, empresa));

            // Checks the original items after every adjustment. The command list is already built,
            // but it is dropped when -1 is returned.
            if (nfeItens.Where(l => l.TotalItem < 0).ToList().Count > 0 || nfeItens.Where(l => l.ValorIcms < 0).ToList().Count > 0)
            {
                return -1; //return para relat.
            }

            if (!gravarDadosBanco)
                return 1;

            // All commands go in one call, without replication, tagged with the destination
            // company.
            var result = new DbHelper().ExecuteNonQueryListaComandos(comandos, eTipoReplicacao.NaoReplicar, new int[] { nfeCab.CodEmpresa });
            return 1;
        }

        /// <summary>
        /// Returns the existing code of the person whose Cpf field matches, or creates a supplier
        /// (Tipo 1) with a new code from ProxCodigoForne and saves it at once.
        /// </summary>
        private int BuscaPessoa(Pessoa pessoaFornec)
        {
            var codFornec = Pessoa.GetFindCodPessoa(pessoaFornec.Cpf);
            if (codFornec != 0) { return codFornec; }//se exisitr cadastro do fornecedor retornar codigo e sair.
            //gravando dados do fornecedor.
            pessoaFornec.SetValueObject("CodPessoa");
            codFornec = Pessoa.ProxCodigoForne();
            pessoaFornec.CodPessoa = codFornec;
            pessoaFornec.Tipo = 1;
            Pessoa.GravarFornecedor(pessoaFornec);
            return codFornec;
        }
        /// <summary>
        /// Recomputes each item total and then spreads any gap between the header totals and the
        /// item sums over the items. It does the same for TotalNF, ValorIcms and ValorBCIcms. Each
        /// gap is split into qtd equal shares, and whatever the shares leave over goes to the item
        /// with the largest value in that field.
        /// </summary>
        private void AtualizarValidarTotaisItensNF(List<NfEntradaItens> lstNfeItens, NfEntradaCab nfeCab)
        {
            var qtd = lstNfeItens.Count;

            #region ValidarTotalNfeEItensAntesDeGravar
            //Rateando diferença no TotalItem e TotalNF
            lstNfeItens.ForEach(l =>
            {
                // Item total = product + IPI + ICMS-ST + other + freight + insurance - discount;
                // ValorAcrescimo keeps only other + freight + insurance.
                l.TotalItem = l.ValorProd + l.IpiValor + l.ValorIcmsSubstTrib + l.ValorOutro + l.ValorFrete + l.ValorSeguro - l.ValorDesconto;
                l.ValorAcrescimo = l.ValorOutro + l.ValorFrete + l.ValorSeguro;
            });

            // Items below the header total are raised. For example, a gap of 0.10 over 3 items
            // with a share of 0.03 adds 0.09, and the remaining 0.01 goes to the largest item.
            if (nfeCab.TotalNF > lstNfeItens.Sum(s => s.TotalItem))
            {
                //Verificando diferenca com base no somatório dos itens
                var difTotal = (nfeCab.TotalNF - lstNfeItens.Sum(s => s.TotalItem)).RoundFloat(2);
                var vlrRateiro = (difTotal / qtd);
                vlrRateiro = vlrRateiro.RoundFloatLow();
                lstNfeItens.ForEach(s => s.TotalItem = s.TotalItem + vlrRateiro);
                if (difTotal > (vlrRateiro * qtd))
                {
                    var diferenca = difTotal - vlrRateiro * qtd;
                    // Ties on the largest total are broken by list order, because First is taken.
                    var itemTemp = lstNfeItens.Where(s => s.TotalItem == lstNfeItens.Max(m => m.TotalItem)).ToList().First();
                    var idItem = itemTemp.SeqItem;
                    lstNfeItens.Where(s => s.SeqItem == idItem).ToList().ForEach(s1 => s1.TotalItem = s1.TotalItem + diferenca);
                }
            }

            //rateando diferença para maior em caso de notas com desconto geral aplicado
            if (lstNfeItens.Sum(s => s.TotalItem) > nfeCab.TotalNF)
            {
                //ajustando valores na nf para casos específicos
                if (nfeCab.TotalNF != (nfeCab.ValorProd + nfeCab.ValorFrete + nfeCab.ValorOutro + nfeCab.ValorProd - nfeCab.ValorDesconto))
                {
                    var vlrTesteNF = nfeCab.ValorProd + nfeCab.ValorFrete + nfeCab.ValorOutro + nfeCab.ValorProd - nfeCab.ValorDesconto;

                    if (lstNfeItens.Sum(s => s.TotalItem) == vlrTesteNF)
                    {
                        nfeCab.TotalNF = vlrTesteNF;
                    }
                }

                //verificando diferenca com base no somatório dos itens
                var dif = (lstNfeItens.Sum(s => s.TotalItem) - nfeCab.TotalNF).RoundFloat(2);
                var vlrDivGeral = (dif / qtd);
                vlrDivGeral = vlrDivGeral.RoundFloatLow();
                lstNfeItens.ForEach(s => s.TotalItem = s.TotalItem - vlrDivGeral);

                // The leftover after the equal shares comes off the item with the largest total.
                if (dif > (vlrDivGeral * qtd))
                {
                    var diferenca = dif - vlrDivGeral * qtd;
                    var itemTemp = lstNfeItens.Where(s => s.TotalItem == lstNfeItens.Max(m => m.TotalItem)).ToList().First();
                    var idItem = itemTemp.SeqItem;
                    lstNfeItens.Where(s => s.SeqItem == idItem).ToList().ForEach(s1 => s1.TotalItem = s1.TotalItem - diferenca);
                }
            }

            // ICMS follows the same rule in either direction: tpdif is negative when the items
            // carry more ICMS than the header.
            if (nfeCab.ValorIcms != lstNfeItens.Sum(s => s.ValorIcms))
            {
                var tpdif = nfeCab.ValorIcms - lstNfeItens.Sum(s => s.ValorIcms);
                var rateio = (tpdif / qtd);
                rateio = rateio.RoundFloatLow();

                lstNfeItens.ForEach(s => s.ValorIcms = s.ValorIcms + rateio);
                // The leftover step only runs for a positive leftover; when tpdif is negative,
                // only the equal shares are applied.
                if (tpdif > (rateio * qtd))
                {
                    var diferenca = tpdif - rateio * qtd;
                    var itemTemp = lstNfeItens.Where(s => s.ValorIcms == lstNfeItens.Max(m => m.ValorIcms)).ToList().First();
                    var idItem = itemTemp.SeqItem;
                    lstNfeItens.Where(s => s.SeqItem == idItem).ToList().ForEach(s1 => s1.ValorIcms = s1.ValorIcms + diferenca);
                }
            }

            // Same sharing for the ICMS base. After this, the Simples Nacional rule in SetGravarNF
            // may replace every base with the item total.
            if (nfeCab.ValorBCIcms != lstNfeItens.Sum(s => s.ValorBCIcms))
            {
                var tpdif = nfeCab.ValorBCIcms - lstNfeItens.Sum(s => s.ValorBCIcms);
                var rateio = (tpdif / qtd);
                rateio = rateio.RoundFloatLow();

                lstNfeItens.ForEach(s => s.ValorBCIcms = s.ValorBCIcms + rateio);
                if (tpdif > (rateio * qtd))
                {
                    var diferenca = tpdif - rateio * qtd;
                    var itemTemp = lstNfeItens.Where(s => s.ValorBCIcms == lstNfeItens.Max(m => m.ValorBCIcms)).ToList().First();
                    var idItem = itemTemp.SeqItem;
                    lstNfeItens.Where(s => s.SeqItem == idItem).ToList().ForEach(s1 => s1.ValorBCIcms = s1.ValorBCIcms + diferenca);
                }
            }
            #endregion
        }
        /// <summary>
        /// Gives each item an internal product, purchase-pack size, stock quantity, entry CFOP,
        /// company and unit price. Lots with the same supplier code receive the product code.
        /// </summary>
        private void CorrelacionarProdutos(List<NfEntradaItens> lstNfeItens, List<ProdCorrelCodBarra> relacoesForn, List<NfEntradaProdLotes> lstLotesProd, List<Produto> lstProduto, List<CfopVinculoNF> listCFOP, int codEmpresa)
        {
            #region CorreacaoDeProdutos
            foreach (var item in lstNfeItens)
            {
                // A saved supplier-code correlation comes first; the barcode is used only when
                // none exists.
                var indice = relacoesForn.FindIndex(s => s.CodProdForn == item.CodProdFornec);
                if (indice >= 0)
                {
                    item.CodProduto = relacoesForn[indice].CodProduto;
                    // A pack size of 0 or below counts as 1, so the quantity is never multiplied
                    // by zero.
                    item.QtdEmbCompra = relacoesForn[indice].QtdEmbCompra > 0 ? relacoesForn[indice].QtdEmbCompra : 1;
                    // Quantity in stock units: for example, 2 commercial units × 12 per pack gives
                    // 24.
                    item.Quantidade = Convert.ToInt32(item.QtdComer) * item.QtdEmbCompra; //atualização executada no método GravarDadosEstoque -  RecalcQtdItens(long numLanc, DbHelper bancoDados).
                    if (lstLotesProd != null)
                    {
                        lstLotesProd.Where(l => l.CodProdFornec == item.CodProdFornec).ToList().ForEach(l => l.CodProduto = item.CodProduto);
                        // PrecoMaximo is taken from the first lot with the same supplier code, or
                        // 0 when there is none.
                        item.PrecoMaximo = lstLotesProd.Where(l => l.CodProdFornec == item.CodProdFornec).ToList().Count > 0 ? lstLotesProd.Where(l => l.CodProdFornec == item.CodProdFornec).ToList().First().PrecoMaximo : 0;
                    }
                }
                else
                {
                    // The digits of the barcode must parse as a number above zero; empty or
                    // non-numeric codes become "0" and count as unmatched.
                    string tBarra = Geral.Geral.FiltrarNumeros(string.IsNullOrEmpty(item.CodBarra) ? "0" : item.CodBarra);
                    string barra = (!long.TryParse(tBarra, out _)) ? "0" : tBarra;
                    if (Convert.ToInt64(barra) > 0)
                    {
                        // The product lookup compares the raw CodBarra, not the filtered digits.
                        var indexLst = lstProduto.FindIndex(s => s.CodBarra == item.CodBarra);
                        if (indexLst >= 0)
                        {
                            var codProduto = lstProduto[indexLst].CodProduto;
                            item.CodProduto = codProduto;
                            item.QtdEmbCompra = lstProduto[indexLst].EmbCompraQtd > 0 ? lstProduto[indexLst].EmbCompraQtd : 1;
                            item.Quantidade = Convert.ToInt32(item.QtdComer) * item.QtdEmbCompra; //atualização executada no método GravarDadosEstoque -  RecalcQtdItens(long numLanc, DbHelper bancoDados).
                            if (lstLotesProd != null)
                            {
                                lstLotesProd.Where(l => l.CodProdFornec == item.CodProdFornec).ToList().ForEach(l => l.CodProduto = item.CodProduto);
                                item.PrecoMaximo = lstLotesProd.Where(l => l.CodProdFornec == item.CodProdFornec).ToList().Count > 0 ? lstLotesProd.Where(l => l.CodProdFornec == item.CodProdFornec).ToList().First().PrecoMaximo : 0;
                            }
                        }
                        else
                        {
                            // An unmatched item keeps CodProduto 0 and its commercial quantity,
                            // with no pack conversion.
                            item.CodProduto = 0;
                            item.Quantidade = item.QtdComer;
                        }
                    }
                    else
                    {
                        item.CodProduto = 0;
                        item.Quantidade = item.QtdComer;
                    }
                }

                #region CorreacaoDeCfop
                // The CFOP on the note is the issuer's outgoing one. The mapping turns it into the
                // entry CFOP and keeps the original in CFOPNF; with no mapping, CFOP becomes "0".
                if (Convert.ToInt32(listCFOP.Where(s => s.CfopSaida == item.CFOP).Count().ToString()) > 0)
                {
                    var cfopEnt = listCFOP.Find(s => s.CfopSaida == item.CFOP).CfopEntrada;
                    item.CFOPNF = item.CFOP;
                    item.CFOP = cfopEnt;
                }
                else
                {
                    item.CFOP = "0";
                }
                #endregion

                #region CorreacaoEmpresa
                item.CodEmpresa = codEmpresa;
                #endregion

                //CorrecaoPreco Maximo dos produtos medicamento devido a quantidade por embalagem
                if (item.PrecoMaximo > 0 && item.QtdEmbCompra > 1)
                {
                    // The maximum price becomes a per-unit price. For example, 60.00 for a pack of
                    // 12 gives 5.00.
                    item.PrecoMaximo = (item.PrecoMaximo / item.QtdEmbCompra).RoundFloat();
                }

                //Atualizando o valor unitário
                item.ValorUnitario = (item.TotalItem / item.Quantidade).RoundFloat();
            }
            #endregion
        }
        /// <summary>
        /// Merges items with the same supplier code and description, then returns new objects
        /// numbered 1, 2, 3… in first-seen order.
        /// </summary>
        private List<NfEntradaItens> AgruparItensNF(List<NfEntradaItens> lstNfeItens)
        {
            List<NfEntradaItens> lstAgruparTipo = new List<NfEntradaItens>();
            foreach (var nfEntradaItem in lstNfeItens)
            {
                // The first occurrence is kept and the later ones are added into it. Because that
                // object also sits in the caller's nfeItens, the original list sees the summed
                // values too.
                var testeExistenciaProdutoAgrupado = lstAgruparTipo.Find(o => o.CodProdFornec == nfEntradaItem.CodProdFornec && o.DescrProdFornec == nfEntradaItem.DescrProdFornec);
                if (testeExistenciaProdutoAgrupado == null)
                {
                    lstAgruparTipo.Add(nfEntradaItem);
                    continue;
                }
                testeExistenciaProdutoAgrupado.IpiBaseCalculo += nfEntradaItem.IpiBaseCalculo;
                testeExistenciaProdutoAgrupado.IpiValor += nfEntradaItem.IpiValor;
                // PrecoMaximo is summed like the amounts, not kept as a maximum.
                testeExistenciaProdutoAgrupado.PrecoMaximo += nfEntradaItem.PrecoMaximo;
                testeExistenciaProdutoAgrupado.QtdComer += nfEntradaItem.QtdComer;
                testeExistenciaProdutoAgrupado.Quantidade += nfEntradaItem.Quantidade;
                testeExistenciaProdutoAgrupado.TotalItem += nfEntradaItem.TotalItem;
                testeExistenciaProdutoAgrupado.ValorAcrescimo += nfEntradaItem.ValorAcrescimo;
                testeExistenciaProdutoAgrupado.ValorBCIcms += nfEntradaItem.ValorBCIcms;
                testeExistenciaProdutoAgrupado.ValorBCSubstTrib += nfEntradaItem.ValorBCSubstTrib;
                testeExistenciaProdutoAgrupado.ValorDesconto += nfEntradaItem.ValorDesconto;
                testeExistenciaProdutoAgrupado.ValorIcms += nfEntradaItem.ValorIcms;
                testeExistenciaProdutoAgrupado.ValorIcmsSubstTrib += nfEntradaItem.ValorIcmsSubstTrib;
                testeExistenciaProdutoAgrupado.ValorOutro += nfEntradaItem.ValorOutro;
                testeExistenciaProdutoAgrupado.ValorProd += nfEntradaItem.ValorProd;
                // Unit values are recomputed from the accumulated totals of the merged items, and
                // are rounded.
                testeExistenciaProdutoAgrupado.ValorUnitario = (testeExistenciaProdutoAgrupado.TotalItem /
                                                               testeExistenciaProdutoAgrupado.Quantidade)
                                                                            .RoundFloat();
                testeExistenciaProdutoAgrupado.ValorUnitComer = (testeExistenciaProdutoAgrupado.ValorProd /
                                                                testeExistenciaProdutoAgrupado.QtdComer)
                                                                            .RoundFloat();
                // FCP rates are not summed; the merged item keeps the higher rate.
                testeExistenciaProdutoAgrupado.AliquotaFCP = testeExistenciaProdutoAgrupado.AliquotaFCP < nfEntradaItem.AliquotaFCP
                                                                            ? nfEntradaItem.AliquotaFCP
                                                                            : testeExistenciaProdutoAgrupado.AliquotaFCP;
                testeExistenciaProdutoAgrupado.AliquotaSubstTribFCP = testeExistenciaProdutoAgrupado.AliquotaSubstTribFCP < nfEntradaItem.AliquotaSubstTribFCP
                                                                            ? nfEntradaItem.AliquotaSubstTribFCP
                                                                            : testeExistenciaProdutoAgrupado.AliquotaSubstTribFCP;

                testeExistenciaProdutoAgrupado.ValorFCP += nfEntradaItem.ValorFCP;
                testeExistenciaProdutoAgrupado.ValorBCSubstTribFCP += nfEntradaItem.ValorBCSubstTribFCP;
                testeExistenciaProdutoAgrupado.ValorSubstTribFCP += nfEntradaItem.ValorSubstTribFCP;

                testeExistenciaProdutoAgrupado.vICMSSTRet += nfEntradaItem.vICMSSTRet;
                testeExistenciaProdutoAgrupado.vBCSTRet += nfEntradaItem.vBCSTRet;
                testeExistenciaProdutoAgrupado.vICMSSubstituto += nfEntradaItem.vICMSSubstituto;
                testeExistenciaProdutoAgrupado.pST += nfEntradaItem.pST;
            }

            var seq = 0;
            List<NfEntradaItens> lstNfEntradaItens = new List<NfEntradaItens>();
            lstAgruparTipo.ForEach(l =>
            {
                seq++;
                // Only the fields listed here are copied; any other property of the new item keeps
                // its default value.
                lstNfEntradaItens.Add(new NfEntradaItens
                {
                    SeqItem = seq,
                    AliquotaIcms = l.AliquotaIcms,
                    AliquotaIcmsSubstTrib = l.AliquotaIcmsSubstTrib,
                    CFOP = l.CFOP,
                    CFOPNF = l.CFOPNF,
                    ChaveNFE = l.ChaveNFE,
                    CodBarra = l.CodBarra,
                    CodEmpresa = l.CodEmpresa,
                    CodNCM = l.CodNCM,
                    CodProdFornec = l.CodProdFornec,
                    CodProduto = l.CodProduto,
                    CST = l.CST,
                    DescrProdFornec = l.DescrProdFornec,
                    Genero = l.Genero,
                    IpiAliquota = l.IpiAliquota,
                    IpiBaseCalculo = l.IpiBaseCalculo,
                    IpiCST = l.IpiCST,
                    IpiValor = l.IpiValor,
                    ModBCIcms = l.ModBCIcms,
                    ModBCST = l.ModBCST,
                    NumLanc = l.NumLanc,
                    NumNF = l.NumNF,
                    Origem = l.Origem,
                    PercRedBCIcms = l.PercRedBCIcms,
                    PrecoMaximo = l.PrecoMaximo,
                    QtdComer = l.QtdComer,
                    Quantidade = l.Quantidade,
                    TotalItem = l.TotalItem.RoundFloat(2),
                    UniComer = l.UniComer,
                    ValorAcrescimo = l.ValorAcrescimo,
                    ValorBCIcms = l.ValorBCIcms,
                    ValorBCSubstTrib = l.ValorBCSubstTrib,
                    ValorDesconto = l.ValorDesconto,
                    ValorIcms = l.ValorIcms,
                    ValorIcmsSubstTrib = l.ValorIcmsSubstTrib,
                    ValorOutro = l.ValorOutro,
                    ValorProd = l.ValorProd,
                    ValorUnitario = l.ValorUnitario,
                    ValorUnitComer = l.ValorUnitComer,
                    QtdEmbCompra = l.QtdEmbCompra,
                    PercMvaSubstTrib = l.PercMvaSubstTrib,
                    AliquotaFCP = l.AliquotaFCP,
                    ValorFCP = l.ValorFCP,
                    ValorBCSubstTribFCP = l.ValorBCSubstTribFCP,
                    AliquotaSubstTribFCP = l.AliquotaSubstTribFCP,
                    ValorSubstTribFCP = l.ValorSubstTribFCP,
                    vICMSSTRet = l.vICMSSTRet,
                    vBCSTRet = l.vBCSTRet,
                    vICMSSubstituto = l.vICMSSubstituto,
                    pST = l.pST
                });
            });
            return lstNfEntradaItens;
        }
        /// <summary>
        /// Sets the company and upper-cases the lot numbers. It then merges lots with the same
        /// product, lot number, supplier code and expiry date by summing QuantLote, and fills
        /// CodProduto from the grouped items.
        /// </summary>
        private List<NfEntradaProdLotes> AgruparLotesProdutos(List<NfEntradaProdLotes> lstLotesProd, List<NfEntradaItens> lstNfEntradaItens, NfEntradaCab nfeCab)
        {
            #region CorreacaoDataLote
            lstLotesProd.ForEach(l =>
            {
                l.CodEmpresa = nfeCab.CodEmpresa;
                // Upper-casing first lets "ab12" and "AB12" merge. Null lot numbers were removed
                // by the caller.
                l.NumLote = l.NumLote.ToUpper();
            });

            List<NfEntradaProdLotes> lstAgruparLotesProd = new List<NfEntradaProdLotes>();
            foreach (var item in lstLotesProd)
            {
                var testeExistenciaLoteAgrupado = lstAgruparLotesProd.Find(o => o.CodProduto == item.CodProduto &&
                                                                         o.NumLote == item.NumLote &&
                                                                         o.CodProdFornec == item.CodProdFornec &&
                                                                         o.DataValidade == item.DataValidade);
                if (testeExistenciaLoteAgrupado != null)
                {
                    testeExistenciaLoteAgrupado.QuantLote += item.QuantLote;
                }
                else
                {
                    // Each new group starts as a copy, so adding quantities never changes the
                    // caller's lot objects.
                    NfEntradaProdLotes n = new NfEntradaProdLotes
                    {
                        NumLanc = item.NumLanc,
                        CodEmpresa = item.CodEmpresa,
                        SeqItem = item.SeqItem,
                        ChaveNFE = item.ChaveNFE,
                        NumNF = item.NumNF,
                        CodProduto = item.CodProduto,
                        CodBarra = item.CodBarra,
                        CodProdFornec = item.CodProdFornec,
                        NumLote = item.NumLote,
                        QuantLote = item.QuantLote,
                        DataFabr = item.DataFabr,
                        DataValidade = item.DataValidade,
                        PrecoMaximo = item.PrecoMaximo,
                        CodProdAnvisa = item.CodProdAnvisa
                    };
                    lstAgruparLotesProd.Add(n);
                }
            }
            var listaFinal = new List<NfEntradaProdLotes>();
            // The filter runs again for each element while listaFinal grows. Once a lot with
            // SeqItem 0 or below has been added, every later lot is skipped.
            foreach (NfEntradaProdLotes v in lstAgruparLotesProd.Where(v => listaFinal.Find(u => u.SeqItem <= 0) == null))
            {
                // The product comes from the first grouped item with the same supplier code.
                v.CodProduto = lstNfEntradaItens.Find(m => m.CodProdFornec == v.CodProdFornec).CodProduto;
                listaFinal.Add(v);
            }
            #endregion
            return listaFinal;
        }
        /// <summary>
        /// Builds product-register update commands from the grouped items, leaving out unmatched
        /// ones (CodProduto 0). One product can appear more than once if several items map to it.
        /// </summary>
        private List<IDbCommand> AtualizarDadosCadastroProduto(List<NfEntradaItens> lstNfEntradaItens)
        {
            List<IDbCommand> comando = new List<IDbCommand>();

            #region AtualizarNCM
            List<KeyValuePair<long, string>> atualizarNCM = new List<KeyValuePair<long, string>>();
            // The NCM is sent for every matched item, even when it is empty.
            atualizarNCM.AddRange(lstNfEntradaItens
                                  .Where(l => l.CodProduto != 0)
                                  .ToList()
                                  .Select(l => new KeyValuePair<long, string>(l.CodProduto, l.CodNCM))
                                  .ToList()
                                );
            if (atualizarNCM.Count > 0)
            {
                comando.Add(Produto.UpdateCodNcm(atualizarNCM));
            }
            #endregion

            #region AtualizarCEST
            List<KeyValuePair<long, string>> atualizarCest = new List<KeyValuePair<long, string>>();
            // CEST is only sent when it is present, so an existing CEST is not overwritten with
            // blank.
            atualizarCest.AddRange(lstNfEntradaItens.Where(l => l.CodProduto != 0 && !string.IsNullOrEmpty(l.CEST))
                                                     .ToList()
                                                     .Select(l => new KeyValuePair<long, string>(l.CodProduto, l.CEST))
                                                     .ToList());
            if (atualizarCest.Count > 0)
            {
                comando.Add(Produto.UpdateCodCEST(atualizarCest));
            }
            #endregion

            #region AtualizarPisCofins
            // Runs only when the PIS/COFINS auto-update setting is non-empty, and only for items
            // flagged "S".
            if (ConfiguracaoGeral.ATUALIZACAOAUTOMATICAPISCOFINS.Length > 0)
            {
                List<KeyValuePair<long, object>> listaPisCofins = new List<KeyValuePair<long, object>>();
                listaPisCofins.AddRange(lstNfEntradaItens.Where(l => l.CodProduto != 0 && l.PisCofins == "S")
                                                         .ToList()
                                                         .Select(l => new KeyValuePair<long, object>(l.CodProduto, l.PisCofins))
                                                         .ToList());
                if (listaPisCofins.Count > 0)
                {
                    comando.Add(Produto.UpdateCampo(listaPisCofins, "PisCofins"));
                }
            }
            #endregion

            #region Produtos ST
            if (ConfiguracaoGeral.ATUALIZACAOAUTOMATICAPRODSUBSTTRIB.Length > 0)
            {
                // Items whose CST is in this list have their products marked by
                // UpdateProdutoSubstTrib, if the related setting is non-empty.
                List<string> lstCstSubstTrib = new List<string>() { "10", "60", "70", "500" };
                var lstSubstTrib = new List<long>();
                lstSubstTrib.AddRange(lstNfEntradaItens.Where(l => l.CodProduto != 0 && lstCstSubstTrib.Contains(l.CST))
                                                         .ToList()
                                                         .Select(l => l.CodProduto)
                                                         .ToList());
                if (lstSubstTrib.Count > 0)
                {
                    comando.Add(ProdTributacao.UpdateProdutoSubstTrib(lstSubstTrib));
                }
            }
            #endregion

            return comando;
        }
        /// <summary>
        /// Returns insert commands for the freight record only when a transport block exists and
        /// ModFrete is "1"; otherwise it returns an empty list.
        /// </summary>
        private List<IDbCommand> GravarDadosConhecimentoFrete(NFEntradaTransporte transporte, NfEntradaCab nfeCab, int codEmpresa)
        {
            if (transporte == null) return new List<IDbCommand>();
            if (transporte.ModFrete != "1") return new List<IDbCommand>();
            // The carrier is looked up by CNPJ. A new one is inserted right away with replication
            // to all, outside the caller's batch, filling fixed defaults for data the XML lacks.
            var codTransporte = Pessoa.GetFindCodPessoa(transporte.CNPJ).ToInt32();
            if (codTransporte == 0)
            {
                int codCidade = Cidades.Buscar(transporte.UF, transporte.Municipio);
                codTransporte = Pessoa.ProxCodigo();
                Pessoa pessoa = new Pessoa
                {
                    Bairro = string.Empty,
                    CEP = "7400000",    //não veio no xml
                    CodPais = 1058,     //não veio no xml
                    CodPessoa = codTransporte,
                    CodCidade = codCidade > 0 ? codCidade : 5208707,
                    Cpf = transporte.CNPJ,
                    Email = string.Empty,
                    Endereco = transporte.Endereco,
                    IE = transporte.InscricaoEstadual,
                    Nome = transporte.NomeTransportadora,
                    NumCasa = "S/N",    //não veio no xml
                    Tipo = 1,
                    UF = transporte.UF
                };
                var helper = new DbHelper();
                helper.ExecuteNonQueryObjeto(pessoa, eTipoPersistencia.Inserir, eTipoReplicacao.Todos);
            }
            // The freight row shares the entry's NumLanc, so nfeCab.NumLanc must be set before
            // this call.
            transporte.CodPessoa = codTransporte;
            transporte.CodEmpresa = codEmpresa;
            transporte.NumLanc = nfeCab.NumLanc;
            return new List<NFEntradaTransporte>() { transporte }.GerarListaComandos();
        }
    }
}
