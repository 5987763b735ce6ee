/*
 * Turns an NF-e page already loaded into a Windows Forms HtmlDocument into entry-invoice objects:
 * header totals, items with their lots, supplier, recipient company, bills and transport. The
 * constructor runs LerGravarHtml once. It walks every table in document order, takes the text of
 * the first legend under the table's parent as the current section label, and hands the table to
 * the matching Gravar method, which writes into shared fields. Order matters: key, number, series
 * and issue date must be read before the ICMS and product tables copy them, and the IPI section
 * writes into the item built last. After the walk, the emitter's tax-regime code adjusts ICMS
 * figures and header flags, and NFBaseXml bundles the result.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace EvveTia.Classes.XmlNFe
{
    /// <summary>
    /// All parse state lives in instance fields that the Gravar methods fill while the constructor
    /// walks the page. Each instance therefore stands for exactly one parsed document and is read
    /// afterwards through NFBaseXml.
    /// </summary>
    public class PortalImportHtml
    {
        /// <summary>
        /// Tax-regime code of the emitter, filled from the emitter section through ValuesNumeric;
        /// it stays "0" when that cell is missing. It is consumed only after the table walk: "1"
        /// rewrites item ICMS bases, "3" selects situation code "00", every other value gives "08",
        /// and it also becomes RegimeTrib.
        /// </summary>
        private string EmitenteCrt = "0";
        /// <summary>
        /// Issue date from the "Dados da NF-e" section. GravarCabNfe and each boleto copy it, so
        /// those sections need this one to come first or they get the default DateTime.
        /// </summary>
        private DateTime dataEmissao;
        /// <summary>
        /// Supplier filled by GravarDadosFornecedor from the emitter section and returned as
        /// PessoaFornecedor.
        /// </summary>
        private Geral.Pessoa pessoaFornecedor;
        /// <summary>
        /// Recipient company filled by GravarDadosEmpresa from the recipient section.
        /// </summary>
        private Geral.EmpresaNf empresa;
        /// <summary>
        /// Stays null unless a "Dados do Transporte" section is seen. The Transportador branch
        /// writes into it, so that section must precede the carrier table.
        /// </summary>
        private NFEntradaTransporte transporte;
        /// <summary>
        /// Boleto lines, one per duplicata table that yields at least three spans. Its count sets
        /// BoletoNF, and parcel numbers continue from the highest NumParcela already in it.
        /// </summary>
        private List<NfEntradaBoletoItens> lstBoleto = new List<NfEntradaBoletoItens>();
        /// <summary>
        /// Payment-form records collected by GravarCobrancaDuplicata when a table carries a "Forma
        /// de Pagamento" label; the last record can get its change value set afterwards.
        /// </summary>
        private List<NfeEntradaFormaPagamento> lstFormaPagamento = new List<NfeEntradaFormaPagamento>();
        private NfEntradaCab nfeCab;
        /// <summary>
        /// Item currently being built. GravarItensNfe replaces it for each product, and the IPI
        /// branch of LerGravarHtml writes into whatever item is here, so each IPI table must come
        /// after its product's detail table.
        /// </summary>
        private NfEntradaItens nfeItem;
        /// <summary>
        /// Last boleto created by GravarCobrancaDuplicata; lstBoleto keeps every one.
        /// </summary>
        private NfEntradaBoletoItens boleto;
        /// <summary>
        /// Scratch lot record reused by each lot loop in GravarItensNfe; the list, not this field,
        /// keeps each finished record.
        /// </summary>
        private NfEntradaProdLotes loteProduto;
        private List<NfEntradaItens> lstNfeItens;
        /// <summary>
        /// Lot and ANVISA records for all items, each linked to its item only through SeqItem.
        /// </summary>
        private List<NfEntradaProdLotes> lstLotesProduto;
        private List<string> lstCampo = new List<string>();
        /// <summary>
        /// Recipient CNPJ after ValuesNumeric, "0" when the cell is absent, returned apart from the
        /// company object.
        /// </summary>
        private string DestCnpj = "0";
        /// <summary>
        /// Returned as the operation nature; the parser does not read it from the page.
        /// </summary>
        private string NatOperacao = "VENDA";
        /// <summary>
        /// Access key from "Dados Gerais". It is stamped on the header, items, lots, bills and
        /// payments, so the general section must be parsed before the others.
        /// </summary>
        private string chaveNfe = "0";
        /// <summary>
        /// Set from the general section. In GravarItensNfe the value "4.00" picks the singular lot
        /// labels and ANVISA handling, and any other value picks the older plural labels.
        /// </summary>
        private string versaoNfe = "4.00";
        /// <summary>
        /// Invoice number and series, copied into the header and into every item and lot key.
        /// </summary>
        private string numNF = "0";
        private string serieNF = "1";
        /// <summary>
        /// Running 1-based item number, incremented before use: the first product gets 1 and the
        /// second gets 2. Lot records reference it to find their item.
        /// </summary>
        private int seqItem = 0;
        /// <summary>
        /// Transport modality after ValuesNumeric. It keeps its value for all later tables, and
        /// only "1" lets the Transportador section fill carrier data.
        /// </summary>
        private string modalidadeFrete = string.Empty;
        private NfeEntradaFormaPagamento entradaFormaPagamento;

        /// <summary>
        /// Parsing happens entirely here. Any exception from a missing cell or an unparsable number
        /// surfaces from the constructor, so no instance is returned.
        /// </summary>
        public PortalImportHtml(HtmlDocument documentHtml)
        {
            LerGravarHtml(documentHtml);
        }

        /// <summary>
        /// Builds a new wrapper on each call but hands over the same list and object references, so
        /// changes made through one result show up in the others. Transporte is null when no
        /// transport section was found.
        /// </summary>
        public NfeBaseXml NFBaseXml()
        {
            var NfeBaseXml = new NfeBaseXml()
            {
                EmitenteCrt = EmitenteCrt,
                DestCnpj = DestCnpj,
                NatOperacao = NatOperacao,
                NfeCab = nfeCab,
                NfeItens = lstNfeItens,
                LotesProduto = lstLotesProduto,
                PessoaFornecedor = pessoaFornecedor,
                Boletos = lstBoleto,
                Transporte = transporte
            };

            return NfeBaseXml;
        }

        /// <summary>
        /// Searches every td under the element, nested ones included, in document order, and keeps
        /// those whose inner HTML contains criterio anywhere. It returns the text of the first span
        /// inside the first match, or null when nothing matches. Because matching is by substring,
        /// a short criterio such as "CNPJ" also hits longer labels and enclosing cells, and the
        /// earliest one wins. The matched cell must hold a span; callers turn null into their own
        /// default with ??.
        /// </summary>
        private object FindElementTableSpan(HtmlElement elementHtml, string criterio)
        {
            var element = elementHtml.GetElementsByTagName("td")
                                     .OfType<HtmlElement>()
                                     .ToList()
                                     .Where(l => (l.InnerHtml ?? "")
                                     .Contains(criterio))
                                     .ToList();

            if (element.Count > 0)
            {
                var elementInnerText = element.FirstOrDefault()
                                              .GetElementsByTagName("span")
                                              .OfType<HtmlElement>()
                                              .FirstOrDefault()
                                              .InnerText;
                return elementInnerText;
            }
            else
                return null;
        }

        /// <summary>
        /// Text of the first span anywhere inside the cell, and the cell must contain one. A ?? at
        /// the call site replaces only a null text, so callers still need the span present.
        /// </summary>
        private object FindElementTdSpan(HtmlElement elementHtml)
        {
            return elementHtml.GetElementsByTagName("span").OfType<HtmlElement>().FirstOrDefault().InnerText;
        }

        /// <summary>
        /// Resets the result objects, then visits each table. One table can fire several of the
        /// checks below, since each is tested independently against the current label or the
        /// table's contents.
        /// </summary>
        private void LerGravarHtml(HtmlDocument documentHtml)
        {
            // Carries the last legend text forward. A table whose parent has no legend keeps the
            // previous section's label, so nested and follow-on tables are treated as part of that
            // section.
            var label = string.Empty;
            pessoaFornecedor = new Geral.Pessoa();
            empresa = new Geral.EmpresaNf();
            nfeCab = new NfEntradaCab();
            lstNfeItens = new List<NfEntradaItens>();
            lstLotesProduto = new List<NfEntradaProdLotes>();
            lstBoleto = new List<NfEntradaBoletoItens>();
            transporte = null;

            // Summary table of the product seen last, paired with the next detail table. A detail
            // table found before any summary table would leave this null when GravarItensNfe reads
            // it.
            HtmlElement dadosProduto = null;
            HtmlElement dadosDadosProduto = null;

            // The collection includes nested tables in document order, so an outer table and the
            // tables inside it are each visited.
            HtmlElementCollection elemets = documentHtml.GetElementsByTagName("TABLE");
            foreach (HtmlElement elementHtml in elemets)
            {
                // First legend anywhere under the table's parent, which can belong to a sibling
                // block rather than to this table.
                var legend = elementHtml.Parent.GetElementsByTagName("legend").OfType<HtmlElement>().FirstOrDefault();
                if (legend != null)
                    label = string.IsNullOrEmpty(legend.InnerText) ? string.Empty : legend.InnerText.Trim();

                if (label.Contains("Dados Gerais"))
                {
                    // Neither lookup in this section has a null default, so both cells must exist.
                    // The version string then steers lot parsing for every item.
                    chaveNfe = FindElementTableSpan(elementHtml, "Chave de Acesso").ToString().ValuesNumeric();
                    versaoNfe = FindElementTableSpan(elementHtml, "Versão XML").ToString();
                }

                if (label.Contains("Dados da NF-e"))
                {
                    // Series and number also have no default. Each is taken from the first cell
                    // containing its label text anywhere, so the order of such cells decides which
                    // one is read.
                    serieNF = FindElementTableSpan(elementHtml, "Série").ToString();
                    numNF = FindElementTableSpan(elementHtml, "Número").ToString();
                    // Convert.ToDateTime parses with the current culture, so the page's date
                    // format must suit it. A missing cell gives DateTime.MinValue, because the
                    // object overload maps null to that value.
                    dataEmissao = Convert.ToDateTime(FindElementTableSpan(elementHtml, "Data de Emissão"));
                }

                // Exact match on "ICMS", unlike the Contains checks above. GravarCabNfe copies
                // key, number, series and date at this moment, so those sections must already have
                // been seen.
                if (label == "ICMS")
                    GravarCabNfe(elementHtml);

                // Counts product-number cells that hold a span. GetAttribute is queried with
                // "className", the name under which the hosted browser exposes the class
                // attribute. A table with such a cell becomes the summary for the next detail
                // table.
                var procuraItem = elementHtml.GetElementsByTagName("td").OfType<HtmlElement>()
                    .Where(l => l.GetAttribute("className") == "fixo-prod-serv-numero" && l.GetElementsByTagName("span").OfType<HtmlElement>().Count() > 0).Count();
                if (procuraItem > 0)
                    dadosProduto = elementHtml;

                // A detail table is one with any descendant that contains both a "Código do
                // Produto" label and a legend. Finding it immediately builds one item from it and
                // the latest summary table.
                var procurar = elementHtml.GetElementsByTagName("*").OfType<HtmlElement>().Where(l => l.GetElementsByTagName("label").OfType<HtmlElement>().Where(x => x.InnerText == "Código do Produto").Count() > 0 && l.GetElementsByTagName("legend").OfType<HtmlElement>().Count() > 0).Count();
                if (procurar > 0)
                {
                    dadosDadosProduto = elementHtml;
                    GravarItensNfe(dadosProduto, dadosDadosProduto);
                }

                if (label.Contains("Imposto Sobre Produtos Industrializados"))
                {
                    foreach (HtmlElement elementtd in elementHtml.GetElementsByTagName("td"))
                    {
                        if (elementtd.InnerHtml != null)
                        {
                            // The trailing "<" requires another tag right after the closing label
                            // tag.
                            if (elementtd.InnerHtml.Contains("<label>Alíquota</label><"))
                            {
                                var ipiAliquota = (FindElementTdSpan(elementtd) ?? "0").ToString().Replace(".", "");
                                nfeItem.IpiAliquota = (float)Convert.ToDouble(ipiAliquota);
                            }

                            if (elementtd.InnerHtml.Contains("<label>Valor IPI</label>"))
                            {
                                var ipiValor = (FindElementTdSpan(elementtd) ?? "0").ToString().Replace(".", "");
                                nfeItem.IpiValor = (float)Convert.ToDouble(ipiValor);
                            }
                        }
                    }
                }

                // Exact label match; recipient data goes into empresa and DestCnpj.
                if (label == "Dados do Destinatário")
                    GravarDadosEmpresa(elementHtml);

                // Exact label match. The emitter section also sets EmitenteCrt, which is used only
                // after the loop, so the position of this section does not affect the regime
                // adjustments.
                if (label == "Dados do Emitente")
                    GravarDadosFornecedor(elementHtml);

                if (versaoNfe == "4.00")
                {
                    // Every table seen while the label reads "Duplicatas" is passed on, nested
                    // ones included. Each call can append one boleto or some payment records.
                    if (label == "Duplicatas")
                    {
                        if (elementHtml != null)
                        {
                            GravarCobrancaDuplicata(elementHtml);
                        }
                    }
                }
                else
                {
                    if (label == "Duplicatas")
                    {
                        if (elementHtml != null)
                        {
                            GravarCobrancaDuplicata(elementHtml);
                        }
                    }
                }


                // The object is created afresh for each table under this label, so a later table
                // under the same label replaces it along with any carrier fields written before.
                if (label == "Dados do Transporte")
                {
                    if (elementHtml != null)
                    {
                        transporte = new NFEntradaTransporte();
                        // ?? 0 turns a missing cell into "0", which never opens the carrier
                        // branch.
                        modalidadeFrete = (FindElementTableSpan(elementHtml, "Modalidade do Frete") ?? 0).ToString().ValuesNumeric();
                        transporte.ModFrete = modalidadeFrete;
                    }
                }

                // Only modality "1" reads carrier details, and transporte must already exist from
                // the transport section.
                if (modalidadeFrete == "1")
                {
                    if (label == "Transportador")
                    {
                        if (elementHtml != null)
                        {
                            // A missing CNPJ cell falls back to "0" before ValuesNumeric.
                            transporte.CNPJ = (FindElementTableSpan(elementHtml, "CNPJ") ?? "0").ToString().ValuesNumeric();
                            // The name lookup has no null default, so that cell is required.
                            // Missing municipality or UF cells fall back to the fixed strings
                            // below.
                            transporte.NomeTransportadora = FindElementTableSpan(elementHtml, "Razão Social / Nome").ToString().ToUpper();
                            transporte.Endereco = (FindElementTableSpan(elementHtml, "Endereço Completo") ?? string.Empty).ToString().ToUpper();
                            transporte.InscricaoEstadual = (FindElementTableSpan(elementHtml, "Inscrição Estadual") ?? string.Empty).ToString().ToUpper();
                            transporte.Municipio = (FindElementTableSpan(elementHtml, "Município") ?? "GOIANIA").ToString().ToUpper();
                            transporte.UF = (FindElementTableSpan(elementHtml, "UF") ?? "GO").ToString().ToUpper();
                            // Takes the key from the header, which holds it only once the ICMS
                            // section has been processed.
                            transporte.ChaveNFE = nfeCab.ChaveNFE;
                        }
                    }
                }
            }

            // For regime "1", every item with ICMS above zero gets its ICMS base set to its
            // product value. The header base and header ICMS become sums over items, and all items
            // get ModBCIcms "3", replacing the "1" set per item. Example: items of 100 (ICMS 3)
            // and 50 (ICMS 0, base 0) give a header base of 100 and header ICMS of 3.
            if (EmitenteCrt == "1")
            {
                lstNfeItens.Where(l => l.ValorIcms > 0).ToList().ForEach(l => l.ValorBCIcms = l.ValorProd);
                nfeCab.ValorBCIcms = lstNfeItens.Sum(l => l.ValorBCIcms);
                nfeCab.ValorIcms = lstNfeItens.Sum(l => l.ValorIcms);
                lstNfeItens.ForEach(l => l.ModBCIcms = "3");
            }

            // BoletoNF is true when there is one or more boletos. RegimeTrib converts the regime
            // text through ToInt32.
            nfeCab.BoletoNF = lstBoleto.Count > 0;
            nfeCab.RegimeTrib = EmitenteCrt.ToInt32();
            // "3" yields situation "00"; any other code, including the default "0", yields "08".
            nfeCab.CodSituacaoNF = EmitenteCrt == "3" ? "00" : "08";
        }

        /// <summary>
        /// Called when the ICMS table is reached. It stamps the identifiers already parsed, then
        /// reads each total by substring label. A missing cell becomes "0" and so 0, and "1.234,56"
        /// becomes 1234.56 because the dot is dropped before the culture-dependent parse.
        /// </summary>
        private void GravarCabNfe(HtmlElement elementHtml)
        {
            nfeCab.ChaveNFE = chaveNfe;
            nfeCab.NumNF = numNF;
            nfeCab.DataEmissao = dataEmissao;
            nfeCab.SerieNF = serieNF;

            // "Base de Cálculo ICMS" is also contained in "Base de Cálculo ICMS ST", so whichever
            // cell containing it comes first in document order is used.
            var valorBCIcms = (FindElementTableSpan(elementHtml, "Base de Cálculo ICMS") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorBCIcms = (float)Convert.ToDouble(valorBCIcms);

            var valorIcms = (FindElementTableSpan(elementHtml, "Valor do ICMS") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorIcms = (float)Convert.ToDouble(valorIcms);

            var valorBCSubstTrib = (FindElementTableSpan(elementHtml, "Base de Cálculo ICMS ST") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorBCSubstTrib = (float)Convert.ToDouble(valorBCSubstTrib);

            var valorIcmsSubstTrib = (FindElementTableSpan(elementHtml, "Valor ICMS Substituição") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorIcmsSubstTrib = (float)Convert.ToDouble(valorIcmsSubstTrib);

            var valorProd = (FindElementTableSpan(elementHtml, "Valor Total dos Produtos") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorProd = (float)Convert.ToDouble(valorProd);

            var valorFrete = (FindElementTableSpan(elementHtml, "Valor do Frete") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorFrete = (float)Convert.ToDouble(valorFrete);

            var valorSeguro = (FindElementTableSpan(elementHtml, "Valor do Seguro") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorSeguro = (float)Convert.ToDouble(valorSeguro);

            var valorOutro = (FindElementTableSpan(elementHtml, "Outras Despesas Acessórias") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorOutro = (float)Convert.ToDouble(valorOutro);

            var valorIpi = (FindElementTableSpan(elementHtml, "Valor Total do IPI") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorIpi = (float)Convert.ToDouble(valorIpi);

            // The invoice total is read the same way and is not checked against the sum of the
            // parts above.
            var totalNf = (FindElementTableSpan(elementHtml, "Valor Total da NFe") ?? "0").ToString().Replace(".", "");
            nfeCab.TotalNF = (float)Convert.ToDouble(totalNf);

            var valorDesconto = (FindElementTableSpan(elementHtml, "Valor Total dos Descontos") ?? "0").ToString().Replace(".", "");
            nfeCab.ValorDesconto = (float)Convert.ToDouble(valorDesconto);
        }

        /// <summary>
        /// Builds one item from a summary table (description, quantity, unit, value) and a detail
        /// table (codes, taxes, barcode, lots). It adds the item's lot records to lstLotesProduto
        /// and then the item to lstNfeItens.
        /// </summary>
        private void GravarItensNfe(HtmlElement elementProduto, HtmlElement elementDadosProduto)
        {
            nfeItem = new NfEntradaItens()
            {
                ChaveNFE = chaveNfe,
                NumNF = numNF
            };
            seqItem = seqItem + 1;
            nfeItem.SeqItem = seqItem;
            // Each fixo-prod-serv-* lookup takes the first cell with that class in the summary
            // table and needs that cell to exist, so the table must list this product's row first.
            nfeItem.DescrProdFornec = elementProduto.GetElementsByTagName("td")
                                                    .OfType<HtmlElement>().ToList()
                                                     .Where(l => l.GetAttribute("className") == "fixo-prod-serv-descricao")
                                                    .FirstOrDefault().InnerText;
            // A quantity of "1.000,0000" becomes "1000,0000", then 1000 under a comma-decimal
            // culture, then a float.
            nfeItem.QtdComer = (float)Convert.ToDouble(elementProduto.GetElementsByTagName("td")
                                                                       .OfType<HtmlElement>().ToList()
                                                                       .Where(l => l.GetAttribute("className") == "fixo-prod-serv-qtd")
                                                                       .FirstOrDefault()
                                                                       .InnerText.Replace(".", ""));

            nfeItem.UniComer = elementProduto.GetElementsByTagName("td")
                                                 .OfType<HtmlElement>().ToList()
                                                 .Where(l => l.GetAttribute("className") == "fixo-prod-serv-uc")
                                                 .FirstOrDefault()
                                                .InnerText;
            nfeItem.ValorProd = (float)Convert.ToDouble(elementProduto.GetElementsByTagName("td")
                                                                       .OfType<HtmlElement>().ToList()
                                                                       .Where(l => l.GetAttribute("className") == "fixo-prod-serv-vb")
                                                                       .FirstOrDefault()
                                                                       .InnerText.Replace(".", ""));



            // References into the detail block: the last table with product codes, the last ICMS
            // table, the ANVISA tables, and the lot tables for each label variant.
            HtmlElement elementHtmlItem = null;
            HtmlElement elementHtmlItemIcms = null;
            List<HtmlElement> lstElementHtmlAnvisa = new List<HtmlElement>();
            List<HtmlElement> lstLoteProduto = new List<HtmlElement>();
            List<HtmlElement> lstLoteProduto10 = new List<HtmlElement>();
            // Classifies each nested table of the detail block. Later tables that match overwrite
            // the code and ICMS references, so the last match in document order is used.
            foreach (HtmlElement element in elementDadosProduto.GetElementsByTagName("TABLE"))
            {
                // Counts descendants that contain both the plural lot-quantity label and a legend,
                // that is, wrappers around a lot block. Tables holding such wrappers are kept out
                // of the ANVISA and pre-4.00 lot lists, so only the inner tables are read.
                var procuraItemLote = element.GetElementsByTagName("*").OfType<HtmlElement>().ToList()
                                             .Where(l => l.GetElementsByTagName("label").OfType<HtmlElement>().ToList()
                                                     .Where(x => x.InnerText == "Quantidade de produtos no lote").Count() > 0 &&
                                                 l.GetElementsByTagName("legend").OfType<HtmlElement>().ToList().Count() > 0).ToList().Count;

                if (element.InnerHtml.Contains("<label>Código do Produto</label>"))
                    elementHtmlItem = element;

                if (element.InnerHtml.Contains("<label>Tributação do ICMS</label>") || element.InnerHtml.Contains("<label>Origem da Mercadoria</label>")) elementHtmlItemIcms = element;

                // ANVISA tables are collected only when they wrap no lot block.
                if (element.InnerHtml.Contains("<label>Código de Produto da ANVISA</label>") && procuraItemLote == 0) lstElementHtmlAnvisa.Add(element);

                // Layout 4.00 uses the singular label "Quantidade de produto no Lote". After each
                // addition, any collected table whose HTML mentions "Valor Aproximado dos
                // Tributos" is dropped, so only tables without that text remain.
                if (versaoNfe == "4.00")
                {
                    if (element.InnerHtml.Contains("<label>Quantidade de produto no Lote</label>") && procuraItemLote == 0)
                    {

                        lstLoteProduto10.Add(element);
                        lstLoteProduto10.RemoveAll(o => o.InnerHtml.Contains("Valor Aproximado dos Tributos"));
                    }
                }
                else
                {
                    if (element.InnerHtml.Contains("<label>Quantidade de produtos no lote</label>") && procuraItemLote == 0)
                    {
                        lstLoteProduto.Add(element);
                    }
                }

                // count1 marks that a commercial EAN cell has been seen in this table; it restarts
                // at 0 for each table.
                var count1 = 0;
                foreach (HtmlElement elementtds in element.GetElementsByTagName("td"))
                {
                    if (elementtds.InnerHtml != null)
                    {
                        if (elementtds.InnerHtml.Contains("<label>Código EAN Comercial</label>"))
                        {
                            // A null span text becomes "0", which the fallback below treats like
                            // an empty code.
                            nfeItem.CodBarra = (FindElementTdSpan(elementtds) ?? "0").ToString();
                            count1 = 1;
                        }

                        // When the commercial EAN is empty or "0", a taxable EAN cell in the same
                        // table, at or after the commercial one, supplies the barcode instead.
                        // Tables processed later can overwrite CodBarra again.
                        if (count1 == 1 && (nfeItem.CodBarra == "" || nfeItem.CodBarra == "0"))
                        {
                            if (elementtds.InnerHtml.Contains("<label>Código EAN Tributável</label>"))
                                nfeItem.CodBarra = (FindElementTdSpan(elementtds) ?? "0").ToString();
                        }
                    }
                }
            }

            // Takes the first fieldset whose HTML contains "PIS" anywhere, then its first cell
            // containing "Valor". The detail block must hold such a fieldset.
            var elementPis = elementDadosProduto
                            .GetElementsByTagName("fieldset").OfType<HtmlElement>().ToList()
                            .Find(tag => tag.InnerHtml.Contains("PIS")).GetElementsByTagName("td")
                            .OfType<HtmlElement>().ToList()
                            .Find(tag => tag.InnerHtml.Contains("Valor"));

            // PisCofins is "S" only when that value cell exists and its span has text; otherwise
            // it is "N".
            if (elementPis == null)
                nfeItem.PisCofins = "N";
            else
            {
                var spanpis = elementPis.GetElementsByTagName("span").OfType<HtmlElement>().FirstOrDefault();
                nfeItem.PisCofins = spanpis == null ? "N" : spanpis.InnerText.Length > 0 ? "S" : "N";
            }


            if (elementHtmlItem != null)
            {

                // Codes and per-item charges come from the last table holding "Código do Produto".
                // NCM has no default and must be present, while the numeric fields fall back to a
                // boxed 0, which prints as "0".
                nfeItem.CodProdFornec = (FindElementTableSpan(elementHtmlItem, "Código do Produto") ?? "0").ToString();
                nfeItem.CodNCM = FindElementTableSpan(elementHtmlItem, "Código NCM").ToString();
                nfeItem.CFOP = (FindElementTableSpan(elementHtmlItem, "CFOP") ?? "0").ToString();
                nfeItem.ValorDesconto = (float)Convert.ToDouble((FindElementTableSpan(elementHtmlItem, "Valor do Desconto") ?? 0).ToString().Replace(".", ""));
                nfeItem.ValorOutro = (float)Convert.ToDouble((FindElementTableSpan(elementHtmlItem, "Outras Despesas Acessórias") ?? 0).ToString().Replace(".", ""));
                nfeItem.ValorFrete = (float)Convert.ToDouble((FindElementTableSpan(elementHtmlItem, "Valor Total do Frete") ?? 0).ToString().Replace(".", ""));
                nfeItem.ValorSeguro = (float)Convert.ToDouble((FindElementTableSpan(elementHtmlItem, "Valor do Seguro") ?? 0).ToString().Replace(".", ""));
            }

            if (elementHtmlItemIcms != null)
            {
                foreach (HtmlElement elementItemIcms in elementHtmlItemIcms.GetElementsByTagName("td"))
                {
                    if (elementItemIcms.InnerHtml != null)
                    {
                        // Either the ICMS tax label or the Simples Nacional operation label gives
                        // the CST, passed through ValuesNumeric. Every later cell that matches
                        // overwrites it.
                        if (elementItemIcms.InnerHtml.Contains("<label>Tributação do ICMS</label>")) nfeItem.CST = (FindElementTdSpan(elementItemIcms) ?? "00").ToString().ValuesNumeric();
                        else if (elementItemIcms.InnerHtml.Contains("<label>Código de Situação da Operação ? Simples Nacional</label>")) nfeItem.CST = (FindElementTdSpan(elementItemIcms) ?? "00").ToString().ValuesNumeric();

                        // The specific "ICMS Normal" label is checked before the generic one, so a
                        // cell containing both is read as the specific value. The same precedence
                        // applies to the rate and value checks below.
                        if (elementItemIcms.InnerHtml.Contains("<label>Base de Cálculo do ICMS Normal</label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.ValorBCIcms = (float)Convert.ToDouble(valorBc);
                        }
                        else if (elementItemIcms.InnerHtml.Contains("<label>Base de Cálculo</label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.ValorBCIcms = (float)Convert.ToDouble(valorBc);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Alíquota do ICMS Normal</label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.AliquotaIcms = (float)Convert.ToDouble(valorBc);
                        }
                        else if (elementItemIcms.InnerHtml.Contains("<label>Alíquota</label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.AliquotaIcms = (float)Convert.ToDouble(valorBc);
                        }
                        else if (elementItemIcms.InnerHtml.Contains("<label>Alíquota aplicável de cálculo do crédito </label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.AliquotaIcms = (float)Convert.ToDouble(valorBc);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Valor do ICMS Normal</label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.ValorIcms = (float)Convert.ToDouble(valorBc);
                        }
                        else if (elementItemIcms.InnerHtml.Contains("<label>Valor</label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.ValorIcms = (float)Convert.ToDouble(valorBc);
                        }
                        else if (elementItemIcms.InnerHtml.Contains("<label>Valor de crédito do ICMS</label>"))
                        {
                            var valorBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.ValorIcms = (float)Convert.ToDouble(valorBc);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Percentual Redução de BC do ICMS Normal</label>"))
                        {
                            var porcRedBc = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.PercRedBCIcms = (float)Convert.ToDouble(porcRedBc);
                        }

                        // The ST fields below each have a single label, so every later matching
                        // cell simply overwrites the earlier value.
                        if (elementItemIcms.InnerHtml.Contains("<label>Base de Cálculo do ICMS ST</label>"))
                        {
                            var valorBcSubstTrib = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.ValorBCSubstTrib = (float)Convert.ToDouble(valorBcSubstTrib);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Alíquota do ICMS ST</label>"))
                        {
                            var aliquotaIcmsSubstTrib = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.AliquotaIcmsSubstTrib = (float)Convert.ToDouble(aliquotaIcmsSubstTrib);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Valor do ICMS ST</label>"))
                        {
                            var valorIcmsSubstTrib = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.ValorIcmsSubstTrib = (float)Convert.ToDouble(valorIcmsSubstTrib);
                        }

                        // Retained ST values and the substitute's own ICMS fill separate fields
                        // and never touch the normal ICMS figures.
                        if (elementItemIcms.InnerHtml.Contains("<label>Valor do ICMS ST retido</label>"))
                        {
                            var vSTRet = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.vICMSSTRet = (float)Convert.ToDouble(vSTRet);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Valor da BC do ICMS ST retido</label>"))
                        {
                            var vBCSTRet = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.vBCSTRet = (float)Convert.ToDouble(vBCSTRet);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Valor do ICMS Próprio do Substituto</label>"))
                        {
                            var vICMSSubstituto = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.vICMSSubstituto = (float)Convert.ToDouble(vICMSSubstituto);
                        }

                        if (elementItemIcms.InnerHtml.Contains("<label>Alíquota suportada pelo Consumidor Final</label>"))
                        {
                            var aliqSubstConsumidorFinal = (FindElementTdSpan(elementItemIcms) ?? "0").ToString().Replace(".", "");
                            nfeItem.pST = (float)Convert.ToDouble(aliqSubstConsumidorFinal);
                        }
                    }
                }
                // Set whenever an ICMS table was found. Regime "1" later changes it to "3" for
                // every item.
                nfeItem.ModBCIcms = "1";
            }

            // Version "4.00" reads lots with singular labels plus ANVISA records; other versions
            // read the older labels in a single pass.
            if (versaoNfe == "4.00")
            {
                if (lstLoteProduto10 != null)
                {
                    if (lstLotesProduto.Find(p => p.SeqItem == nfeItem.SeqItem) != null)
                    {
                        foreach (HtmlElement elementLote in lstLoteProduto10)
                        {
                            var numLote = "";
                            loteProduto = new NfEntradaProdLotes()
                            {
                                SeqItem = nfeItem.SeqItem,
                                ChaveNFE = chaveNfe,
                                CodBarra = nfeItem.CodBarra,
                                CodProdFornec = nfeItem.CodProdFornec,
                                NumNF = numNF
                            };
                            foreach (HtmlElement elementTDLote in elementLote.GetElementsByTagName("td"))
                            {
                                var textoDigitavel = elementTDLote.InnerHtml ?? string.Empty;
                                if (textoDigitavel.Contains("<label>Número do Lote do produto</label>"))
                                {
                                    loteProduto.NumLote = FindElementTdSpan(elementTDLote).ToString();
                                    numLote = loteProduto.NumLote;
                                }

                                if (textoDigitavel.Contains("<label>Quantidade de produto no Lote</label>"))
                                    loteProduto.QuantLote = Convert.ToDecimal(FindElementTdSpan(elementTDLote).ToString().Replace(".", ",")).ToFloat();

                                if (textoDigitavel.Contains("<label>Data de fabricação/ Produção</label>"))
                                    loteProduto.DataFabr = Convert.ToDateTime(FindElementTdSpan(elementTDLote));

                                if (textoDigitavel.Contains("<label>Data de validade</label>"))
                                    loteProduto.DataValidade = Convert.ToDateTime(FindElementTdSpan(elementTDLote));
                            }

                            if (lstLotesProduto.Find(p => p.SeqItem == nfeItem.SeqItem && p.NumLote == loteProduto.NumLote) != null)
                            {
                                foreach (NfEntradaProdLotes lote in lstLotesProduto)
                                {
                                    lote.QuantLote = lote.QuantLote + loteProduto.QuantLote;
                                }
                            }
                            else
                            {
                                lstLotesProduto.Add(loteProduto);
                            }
                        }
                    }
                    else
                    {
                        // Each collected lot table becomes its own lot record, keyed by this
                        // item's SeqItem, key, number, barcode and supplier code.
                        foreach (HtmlElement elementLote in lstLoteProduto10)
                        {
                            loteProduto = new NfEntradaProdLotes()
                            {
                                SeqItem = nfeItem.SeqItem,
                                ChaveNFE = chaveNfe,
                                CodBarra = nfeItem.CodBarra,
                                CodProdFornec = nfeItem.CodProdFornec,
                                NumNF = numNF
                            };
                            foreach (HtmlElement elementTDLote in elementLote.GetElementsByTagName("td"))
                            {
                                var textoDigitavel = elementTDLote.InnerHtml ?? string.Empty;
                                if (textoDigitavel.Contains("<label>Número do Lote do produto</label>"))
                                    loteProduto.NumLote = FindElementTdSpan(elementTDLote).ToString();

                                // Here the dot becomes a comma instead of being removed before
                                // Convert.ToDecimal: "2.5" turns into "2,5", read as 2.5 under a
                                // comma-decimal culture, then ToFloat.
                                if (textoDigitavel.Contains("<label>Quantidade de produto no Lote</label>"))
                                    loteProduto.QuantLote = Convert.ToDecimal(FindElementTdSpan(elementTDLote).ToString().Replace(".", ",")).ToFloat();

                                // Manufacturing and expiry dates use Convert.ToDateTime with the
                                // current culture.
                                if (textoDigitavel.Contains("<label>Data de fabricação/ Produção</label>"))
                                    loteProduto.DataFabr = Convert.ToDateTime(FindElementTdSpan(elementTDLote));

                                if (textoDigitavel.Contains("<label>Data de validade</label>"))
                                    loteProduto.DataValidade = Convert.ToDateTime(FindElementTdSpan(elementTDLote));
                            }

                            // Every record is appended as it is, with no merging by lot number.
                            lstLotesProduto.Add(loteProduto);
                        }
                    }
                }

                // Adds one extra record per ANVISA table, with the product code and maximum price
                // but no lot number. These follow the item's lot records in lstLotesProduto.
                if (lstElementHtmlAnvisa != null)
                {
                    foreach (HtmlElement elementLote in lstElementHtmlAnvisa)
                    {
                        loteProduto = new NfEntradaProdLotes()
                        {
                            SeqItem = nfeItem.SeqItem,
                            ChaveNFE = chaveNfe,
                            CodBarra = nfeItem.CodBarra,
                            CodProdFornec = nfeItem.CodProdFornec,
                            NumNF = numNF
                        };
                        foreach (HtmlElement elementTDLote in elementLote.GetElementsByTagName("td"))
                        {
                            var textoDigitavel = elementTDLote.InnerHtml ?? string.Empty;
                            if (textoDigitavel.Contains("<label>Código de Produto da ANVISA</label>"))
                                loteProduto.CodProdAnvisa = FindElementTdSpan(elementTDLote).ToString();

                            if (textoDigitavel.Contains("<label>Preço Máximo Consumidor</label>"))
                                loteProduto.PrecoMaximo = (float)Convert.ToDouble(FindElementTdSpan(elementTDLote).ToString().Replace(".", ""));
                        }
                        lstLotesProduto.Add(loteProduto);
                    }
                }
            }
            else
            {
                // Pre-4.00 layout: the labels "Nro. do Lote" and "Data de fabricação" are used,
                // and the maximum price is read from the same lot table.
                if (lstLoteProduto != null)
                {
                    foreach (HtmlElement elementLote in lstLoteProduto)
                    {
                        loteProduto = new NfEntradaProdLotes()
                        {
                            SeqItem = nfeItem.SeqItem,
                            ChaveNFE = chaveNfe,
                            CodBarra = nfeItem.CodBarra,
                            CodProdFornec = nfeItem.CodProdFornec,
                            NumNF = numNF
                        };
                        foreach (HtmlElement elementTDLote in elementLote.GetElementsByTagName("td"))
                        {
                            var textoDigitavel = elementTDLote.InnerHtml ?? string.Empty;

                            if (textoDigitavel.Contains("<label>Nro. do Lote</label>"))
                                loteProduto.NumLote = FindElementTdSpan(elementTDLote).ToString();

                            // Dots are dropped and the result is cut to an integer: "1.250" gives
                            // 1250, and "3,9" gives 3 under a comma-decimal culture.
                            if (textoDigitavel.Contains("<label>Quantidade de produtos no lote</label>"))
                                loteProduto.QuantLote = (int)Convert.ToDouble(FindElementTdSpan(elementTDLote).ToString().Replace(".", ""));

                            if (textoDigitavel.Contains("<label>Data de fabricação</label>"))
                                loteProduto.DataFabr = Convert.ToDateTime(FindElementTdSpan(elementTDLote));

                            if (textoDigitavel.Contains("<label>Data de validade</label>"))
                                loteProduto.DataValidade = Convert.ToDateTime(FindElementTdSpan(elementTDLote));

                            if (textoDigitavel.Contains("<label>Preço Máximo Consumidor</label>"))
                                loteProduto.PrecoMaximo = (float)Convert.ToDouble(FindElementTdSpan(elementTDLote).ToString().Replace(".", ""));
                        }

                        lstLotesProduto.Add(loteProduto);

                    }
                }
            }


            // A barcode containing "SEM GTIN" in any case, or shorter than 8 characters, is
            // replaced by a 15-digit number from GetRandom. CodBarra must have been set by an EAN
            // cell, since ToUpper is called on it directly.
            if (nfeItem.CodBarra.ToUpper().Contains("SEM GTIN") || nfeItem.CodBarra.Length < 8)
            {
                var barra = GetRandom();
                nfeItem.CodBarra = barra;

                if (nfeItem.CodBarra.Length > 15)
                {
                    var random = nfeItem.CodBarra.Remove(14, nfeItem.CodBarra.Length);
                    nfeItem.CodBarra = random.Replace(".", "").Replace(",", "");
                }

                // Only the first lot record of this item receives the replacement barcode. Its
                // other records keep the value copied when they were created.
                var tem = lstLotesProduto.Find(o => o.SeqItem == nfeItem.SeqItem);
                if (tem != null)
                {

                    tem.CodBarra = nfeItem.CodBarra;
                }

            }

            // The item goes in last, after its lot records, under the SeqItem they already carry.
            lstNfeItens.Add(nfeItem);
        }

        /// <summary>
        /// Converts a fresh Guid into a decimal string and keeps its first 15 digits.
        /// </summary>
        private string GetRandom()
        {
            String random = RandomizarLong(Guid.NewGuid()).ToString();
            // Remove starts at Length - (Length - 15), which is 15, and deletes Length - 15
            // characters. For a 38-digit string it deletes 23 and leaves 15, so the string must
            // have at least 15 digits.
            return random.Remove(random.Length - (random.Length - 15), random.Length - 15);
        }

        /// <summary>
        /// Fills the recipient company from its section. Each field falls back to an empty string,
        /// and CEP loses its hyphen.
        /// </summary>
        private void GravarDadosEmpresa(HtmlElement elementHtml)
        {
            empresa.RazaoSocial = (FindElementTableSpan(elementHtml, "Nome / Razão Social") ?? string.Empty).ToString();
            // The CNPJ lookup runs twice with the same criterio, so DestCnpj and empresa.Cnpj
            // always agree. Any cell mentioning "CNPJ" can match, and the first one wins.
            DestCnpj = (FindElementTableSpan(elementHtml, "CNPJ") ?? "0").ToString().ValuesNumeric();
            empresa.Cnpj = (FindElementTableSpan(elementHtml, "CNPJ") ?? "0").ToString().ValuesNumeric();
            empresa.Endereco = (FindElementTableSpan(elementHtml, "Endereço") ?? string.Empty).ToString();
            empresa.Bairro = (FindElementTableSpan(elementHtml, "Bairro / Distrito") ?? string.Empty).ToString();
            empresa.CEP = (FindElementTableSpan(elementHtml, "CEP") ?? string.Empty).ToString().Replace("-", "");
            var cidadeEstado = (FindElementTableSpan(elementHtml, "Município") ?? string.Empty).ToString();
            // The municipality text is split on '-'. "1234567 - CITY" gives two parts, and
            // "1234567" goes to ToInt32. Any other piece count, such as a city name with its own
            // hyphen, falls back to the fixed code.
            var paramCidade = cidadeEstado.Split('-');
            if (paramCidade.Count() == 2)
                empresa.CodCidade = paramCidade[0].Trim().ToInt32();
            else
                empresa.CodCidade = 5208707;

            empresa.CodPais = 1058;

            empresa.InscEst = (FindElementTableSpan(elementHtml, "Inscrição Estadual") ?? string.Empty).ToString();
            // Removes only parentheses and hyphens, so "(11) 1234-5678" becomes "11 12345678" with
            // the space kept.
            empresa.Telefone = (FindElementTableSpan(elementHtml, "Telefone") ?? string.Empty).ToString().Replace("(", "").Replace(")", "").Replace("-", "");
        }

        /// <summary>
        /// Follows the recipient parser, but stores the emitter's CNPJ in Cpf, marks Tipo 1 and
        /// also reads the tax-regime code. CEP defaults to "0" here instead of an empty string.
        /// </summary>
        private void GravarDadosFornecedor(HtmlElement elementHtml)
        {
            pessoaFornecedor.Nome = (FindElementTableSpan(elementHtml, "Nome / Razão Social") ?? string.Empty).ToString();
            pessoaFornecedor.Cpf = (FindElementTableSpan(elementHtml, "CNPJ") ?? "0").ToString().ValuesNumeric();
            pessoaFornecedor.Endereco = (FindElementTableSpan(elementHtml, "Endereço") ?? string.Empty).ToString();
            pessoaFornecedor.Bairro = (FindElementTableSpan(elementHtml, "Bairro / Distrito") ?? string.Empty).ToString();
            pessoaFornecedor.CEP = (FindElementTableSpan(elementHtml, "CEP") ?? "0").ToString().Replace("-", "");
            var cidadeEstado = (FindElementTableSpan(elementHtml, "Município") ?? string.Empty).ToString();
            var paramCidade = cidadeEstado.Split('-');
            // Same municipality rule as for the company: exactly two parts give the code before
            // the hyphen, and anything else gives the fixed default.
            pessoaFornecedor.CodCidade = paramCidade.Length == 2 ? paramCidade[0].Trim().ToInt32() : 5208707;
            pessoaFornecedor.Tipo = 1;
            pessoaFornecedor.CodPais = 1058;
            // State registration defaults to "0" when the cell is absent.
            pessoaFornecedor.IE = Convert.ToString((FindElementTableSpan(elementHtml, "Inscrição Estadual") ?? "0").ToString());
            pessoaFornecedor.TelFixo = (FindElementTableSpan(elementHtml, "Telefone") ?? string.Empty).ToString().Replace("(", "").Replace(")", "").Replace("-", "");

            // Read here but applied only after the table walk in LerGravarHtml.
            EmitenteCrt = (FindElementTableSpan(elementHtml, "Código de Regime Tributário") ?? "0").ToString().ValuesNumeric();
        }

        /// <summary>
        /// Reads one duplicata-section table in one of two modes, chosen by whether any label in it
        /// contains "Forma de Pagamento". Payment mode reads spans by position into payment
        /// records. Otherwise the 2nd span is the due date and the 3rd the amount of one boleto.
        /// </summary>
        private void GravarCobrancaDuplicata(HtmlElement elementHtml)
        {
            var formaPagamento = "";
            var valorTEF = 0F;
            var TroccoDin = 0F;

            var count = 0;
            var p = 0;
            var pendaso = 0;
            var vColorenada = 0F;
            var newDate = new DateTime(1900, 01, 01);
            // Tables with no descendant elements add nothing.
            if (elementHtml.GetElementsByTagName("*").OfType<HtmlElement>().ToList().Count > 0)
            {
                int y4;
                int maxValue;
                // Find element Forma Pagamento TAG Label
                var procuraFormaPagamento = elementHtml.GetElementsByTagName("label");
                string formaPgto = "";
                foreach (HtmlElement elementCobrancaFormaPagamento in procuraFormaPagamento)
                {
                    // The first label whose text contains the phrase decides the mode.
                    if (elementCobrancaFormaPagamento.InnerText.Contains("Forma de Pagamento") || elementCobrancaFormaPagamento.InnerText == "Forma de Pagamento")
                    {
                        formaPgto = elementCobrancaFormaPagamento.InnerText;
                        break;
                    }
                }

                 // The total span count picks the payment layout. maxValue starts one below it and
                 // drops by six for each completed group.
                 y4 = elementHtml.GetElementsByTagName("span").Count;

                 maxValue = y4 - 1;


                foreach (HtmlElement elementCobranca in elementHtml.GetElementsByTagName("span"))
                {
                    if (formaPgto.Contains("Forma de Pagamento"))
                    {
                        // With six spans or fewer, spans 1 to 3 give the form, the paid value and
                        // the change.
                        if (y4 <= 6)
                        {
                            p = p + 1;
                            if (p == 1)
                            {
                                formaPagamento = elementCobranca.InnerText;
                            }
                            if (p == 2)
                            {
                                valorTEF = (float)Convert.ToDouble(elementCobranca.InnerText.Replace(".", ""));
                            }
                            if (p == 3)
                            {
                                string aux = elementCobranca.InnerText ?? "";
                                // The "0" prefix makes an empty change text parse as 0, and "5,00"
                                // becomes "05,00", read as 5 under a comma-decimal culture.
                                TroccoDin = Convert.ToDecimal(Convert.ToDouble("0" + aux.Replace(".", ""))).ToFloat();
                            }
                            if (p == 7)
                            {
                                var newentradaFormaPagamento = new NfeEntradaFormaPagamento()
                                {
                                    ChaveNfe = chaveNfe,
                                    CodEmpresa = 0,
                                    FormaPagamento = formaPagamento,
                                    Pagamento = valorTEF,
                                    Troco = TroccoDin
                                };
                                lstFormaPagamento.Add(newentradaFormaPagamento);
                                pendaso = 0;
                            }
                        }
                        else
                        {
                            // Larger tables use six spans per payment. Example with 13 spans, so
                            // maxValue is 12: spans 1-6 make record A and leave maxValue 6, spans
                            // 7-12 make record B and leave 0. Span 13 then finds maxValue 0, is
                            // forced to position 7, and its text becomes B's change.
                            p = p + 1;

                            if (maxValue == 0)
                                p = 7;

                            if (p == 1 && maxValue > 1)
                            {
                                // Only the first two characters of the trimmed form text are kept,
                                // so the text needs at least two characters.
                                formaPagamento = elementCobranca.InnerText.Trim().Substring(0, 2);
                            }
                            if (p == 2 && maxValue > 1)
                            {
                                valorTEF = (float)Convert.ToDouble(elementCobranca.InnerText.Replace(".", ""));
                            }
                            // At the sixth span of a group, a record is appended with zero change,
                            // the position counter restarts and six spans are taken off maxValue.
                            if (p == 6 && maxValue > 1)
                            {
                                var newentradaFormaPagamento = new NfeEntradaFormaPagamento()
                                {
                                    ChaveNfe = chaveNfe,
                                    CodEmpresa = 0,
                                    FormaPagamento = formaPagamento,
                                    Pagamento = valorTEF,
                                    Troco = 0
                                };
                                lstFormaPagamento.Add(newentradaFormaPagamento);
                                p = 0;
                                maxValue = maxValue - 6;
                            }
                            if (p == 7)
                            {
                                string aux = elementCobranca.InnerText ?? "";
                                TroccoDin = Convert.ToDecimal(Convert.ToDouble("0" + aux.Replace(".", ""))).ToFloat();
                                pendaso = pendaso + 1;
                                // The change goes onto the last record appended, so a record must
                                // already exist at that point.
                                lstFormaPagamento.LastOrDefault<NfeEntradaFormaPagamento>().Troco = TroccoDin;
                            }
                        }
                    }
                    else
                    {
                        // Bill mode: span 2 is parsed as the due date with the current culture and
                        // span 3 as the amount after dropping dots. Later spans are counted but
                        // not read.
                        count = count + 1;
                        if (count == 2)
                        {
                            newDate = Convert.ToDateTime(elementCobranca.InnerText);
                        }
                        if (count == 3)
                        {
                            vColorenada = (float)Convert.ToDouble(elementCobranca.InnerText.Replace(".", ""));
                        }
                    }
                }
                // A boleto is added only when at least three spans were seen. The parcel number is
                // one above the highest existing NumParcela, or 1 for the first: existing parcels
                // 1 and 2 give 3.
                if (count >= 3)
                {
                    var maiorNumeroParcela = lstBoleto.Count > 0 ? lstBoleto.Max(l => l.NumParcela + 1) : 1;

                    boleto = new NfEntradaBoletoItens()
                    {
                        ChaveNfe = chaveNfe,
                        DataEmissao = dataEmissao,
                        Valor = vColorenada,
                        Vencimento = newDate,
                        NumParcela = maiorNumeroParcela
                    };
                    lstBoleto.Add(boleto);
                }
            }
        }

        /// <summary>
        /// Reads the Guid's 16 bytes, in ToByteArray order, as one big-endian base-256 number: the
        /// first byte is multiplied by 256^15 and the last by 1. The result lies between 0 and
        /// 2^128 - 1; a first byte of 1 followed by zeros gives 2^120.
        /// </summary>
        public System.Numerics.BigInteger RandomizarLong(Guid guid)
        {
            System.Numerics.BigInteger bigint = 0;
            byte[] idInBytes = guid.ToByteArray();

            int counter = idInBytes.Count() - 1;

            foreach (byte b in idInBytes)
            {
                // counter runs from 15 down to 0, one step per byte.
                bigint += b * System.Numerics.BigInteger.Pow(256, counter--);
            }
            return bigint;
        }
        /// <summary>
        /// Returns a value from min inclusive up to max exclusive, using a new Random for every
        /// call.
        /// </summary>
        public int RandomNumber(int min, int max)
        {
            Random random = new Random();
            return random.Next(min, max);
        }

    }
}
