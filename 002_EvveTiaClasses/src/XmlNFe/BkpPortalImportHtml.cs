/*
 * Parses a rendered electronic invoice page, given as a collection of HTML elements, into header,
 * item, lot, supplier, recipient and installment objects. The constructor runs the whole parse at
 * once. It walks every element in collection order and remembers the latest section heading in
 * stGrupo. Elements whose text matches known label pairs are sent to the Gravar helpers. Every
 * helper reads table cells through the shared lstCampo buffer, where index 0 holds the label and
 * index 1 the value, and each cell is cleared after it is read. The access key, number, series and
 * emission date are copied into items, lots, header and installments only when those objects are
 * built, so those values must come earlier in the collection. NFBaseXml then bundles the filled
 * fields for the caller.
 */
using DevExpress.XtraEditors;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using EvveTia.Classes.Config;
using System.Linq;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.XmlNFe
{
    /// <summary>
    /// An instance is used once. All fields are filled inside the constructor, and NFBaseXml only
    /// reads what that run left behind.
    /// </summary>
    public class BkpPortalImportHtml
    {
        /// <summary>
        /// Stays "0" unless GravarDadosFornecedor finds a "Código de Regime Tributário" cell. The
        /// value "1" switches on the ICMS post-pass at the end of LerGravarHtml.
        /// </summary>
        private string EmitenteCrt = "0";
        /// <summary>
        /// Filled only from the recipient's "CNPJ" cell in GravarDadosEmpresa. It stays "0" when
        /// the page has no such cell.
        /// </summary>
        private string DestCnpj = "0";
        /// <summary>
        /// Never reassigned in this class. GravarCabNfe is called for the "Natureza da Operação"
        /// block but has no branch for that label, so the page's value does not reach this field.
        /// </summary>
        private string NatOperacao = "VENDA"; //sempre vai ser venda
        /// <summary>
        /// Set by the key/number and series blocks in LerGravarHtml. Items, lots, boletos and the
        /// header copy them at the moment they are built, so anything built earlier keeps these
        /// defaults.
        /// </summary>
        private string chaveNfe = "0", numNF = "0", serie = "1";
        /// <summary>
        /// Holds default(DateTime) until a "Data de emissão" cell is read. GravarCabNfe and
        /// GravarCobrancaDuplicata copy it from there.
        /// </summary>
        private DateTime dataEmissao;
        /// <summary>
        /// Supplier data from the emitter section. It is created fresh at the start of each parse
        /// and then filled cell by cell.
        /// </summary>
        private Pessoa pessoaFornecedor;
        /// <summary>
        /// Recipient data filled by GravarDadosEmpresa. It is created fresh in LerGravarHtml
        /// alongside the other result objects.
        /// </summary>
        private EmpresaNf empresa;
        /// <summary>
        /// The header is built up across several GravarCabNfe calls. Each call overwrites only the
        /// fields whose labels appear in the block it reads.
        /// </summary>
        private NfEntradaCab nfeCab;
        /// <summary>
        /// The item under construction. GravarItensNfe replaces it with a new object on every call
        /// and adds it to lstNfeItens at the end.
        /// </summary>
        private NfEntradaItens nfeItens;
        /// <summary>
        /// The installment under construction in GravarCobrancaDuplicata. It is replaced by a fresh
        /// object after each completed installment.
        /// </summary>
        private NfEntradaBoletoItens boleto;
        /// <summary>
        /// The lot under construction. It is created once per lot table found in an item's detail
        /// block.
        /// </summary>
        private NfEntradaProdLotes loteProduto;
        private List<NfEntradaItens> lstNfeItens;
        /// <summary>
        /// Unlike the other lists, this one is created at the field, and GravarCobrancaDuplicata
        /// replaces it on every call.
        /// </summary>
        private List<NfEntradaBoletoItens> lstBoleto = new List<NfEntradaBoletoItens>();
        private List<NfEntradaProdLotes> lstLotesProduto;
        /// <summary>
        /// Shared scratch buffer for one table cell: the trimmed span texts in order, so index 0 is
        /// the label and index 1 the value. Every reader clears it after each td, so values never
        /// carry over from one cell to the next.
        /// </summary>
        private List<string> lstCampo = new List<string>();
        /// <summary>
        /// Parsing happens here. The walk depends on the collection's order, because a section
        /// heading must be met before the elements that belong to that section.
        /// </summary>
        public BkpPortalImportHtml(HtmlElementCollection CollectionHtml)
        {
            LerGravarHtml(CollectionHtml);
        }
        /// <summary>
        /// Returna todos dados da NFe, Cabeçalho, itens, forncecor e etc...
        /// </summary>
        /// <returns>NfeBaseXml</returns>
        public NfeBaseXml NFBaseXml()
        {
            // The object initializer hands over the same list and header references, not copies.
            // Calling this twice gives two wrappers over the same objects.
            return new NfeBaseXml
            {
                EmitenteCrt = EmitenteCrt,
                DestCnpj = DestCnpj,
                NatOperacao = NatOperacao,
                NfeCab = nfeCab,
                NfeItens = lstNfeItens,
                LotesProduto = lstLotesProduto,
                PessoaFornecedor = pessoaFornecedor,
                Boletos = lstBoleto
            };
        }
        /// <summary>
        /// Single pass over the collection, followed by a post-pass on the items when the emitter's
        /// CRT is "1". Each if below is independent, so one element can feed several parsers in the
        /// same iteration.
        /// </summary>
        private void LerGravarHtml(HtmlElementCollection CollectionHtml)
        {
            // Empty until the first heading is met, so no section-gated branch can fire before it.
            var stGrupo = string.Empty;
            // Result objects are recreated here, while lstBoleto and lstCampo keep their field
            // initialisers.
            pessoaFornecedor = new Pessoa();
            empresa = new EmpresaNf();
            nfeCab = new NfEntradaCab();
            lstNfeItens = new List<NfEntradaItens>();
            lstLotesProduto = new List<NfEntradaProdLotes>();

            // If the collection holds both a container element and its nested elements, each of
            // them is tested on its own and may be parsed more than once.
            foreach (HtmlElement element in CollectionHtml)
            {
                if (element.InnerText != null)
                {
                    // The whole trimmed text must equal the heading. A parent element whose text
                    // also includes other content does not change the current section.
                    if ((element.InnerText.Trim() == "Dados do Emitente") ||
                    (element.InnerText.Trim() == "Dados do Destinatário") ||
                    (element.InnerText.Trim() == "Dados dos Produtos e Serviços") ||
                    (element.InnerText.Trim() == "Totais") ||
                    (element.InnerText.Trim() == "Dados do Transporte") ||
                    (element.InnerText.Trim() == "TRANSPORTADOR") ||
                    (element.InnerText.Trim() == "VEÍCULO") ||
                    (element.InnerText.Trim() == "REBOQUE") ||
                    (element.InnerText.Trim() == "VOLUMES") ||
                    (element.InnerText.Trim() == "DUPLICATAS") ||
                    (element.InnerText.Trim() == "INFORMAÇÕES COMPLEMENTARES DE INTERESSE DO CONTRIBUINTE"))
                    {
                        // Stays in force until the next matching heading. For example, elements
                        // after "Totais" and before "Dados do Transporte" are treated as part of
                        // "Totais".
                        stGrupo = element.InnerText.Trim();
                    }
                }

                // Selects the block with the access key and the invoice number. The `?? ""` keeps
                // the Contains test from failing when InnerText is null.
                if (element.InnerHtml != null && (element.InnerText ?? "").Contains("Chave de Acesso") && element.InnerHtml.Contains("Número"))
                {
                    // Each td is one label/value cell: its first span is the label and its second
                    // span is the value.
                    foreach (HtmlElement elemtd in element.GetElementsByTagName("td"))
                    {
                        if (elemtd != null)
                        {
                            foreach (HtmlElement elementSpan in elemtd.GetElementsByTagName("span"))
                            {
                                if (elementSpan.InnerText != null)
                                {
                                    lstCampo.Add(elementSpan.InnerText.Trim());
                                }
                                else
                                {
                                    // "0" keeps the positions stable when a span has no text, so
                                    // the value stays at index 1.
                                    lstCampo.Add("0");
                                }
                            }

                            if (lstCampo.Count > 0)
                            {
                                if (lstCampo[0] == "Chave de Acesso")
                                {
                                    // The value at index 1 is passed through ValuesNumeric before
                                    // it is stored as the key.
                                    chaveNfe = lstCampo[1].ValuesNumeric();
                                }
                                if (lstCampo[0] == "Número NF-e")
                                {
                                    numNF = lstCampo[1].ValuesNumeric();
                                }

                            }
                            // Clearing per td makes the next cell start at index 0 again.
                            lstCampo.Clear();
                        }

                    }
                }
                // Same cell pattern as the key block, applied to the series and emission date.
                if (element.InnerHtml != null && (element.InnerText ?? "").Contains("Série") && element.InnerHtml.Contains("Data de emissão"))
                {
                    foreach (HtmlElement elemtd in element.GetElementsByTagName("td"))
                    {
                        if (elemtd != null)
                        {
                            foreach (HtmlElement elementSpan in elemtd.GetElementsByTagName("span"))
                            {
                                if (elementSpan.InnerText != null)
                                {
                                    lstCampo.Add(elementSpan.InnerText.Trim());
                                }
                                else
                                {
                                    lstCampo.Add("0");
                                }
                            }

                            if (lstCampo.Count > 0)
                            {
                                if (lstCampo[0] == "Série")
                                {
                                    // The series is kept as the raw trimmed text, with no
                                    // conversion.
                                    serie = lstCampo[1];
                                }
                                if (lstCampo[0] == "Data de emissão")
                                {
                                    // This date is copied later into the header and into every
                                    // installment.
                                    dataEmissao = lstCampo[1].ToDateTime();
                                }
                            }
                            lstCampo.Clear();
                        }

                    }
                }
                // Gated by the current section, so only "Descrição" cells under the
                // additional-information heading are read.
                if (element.InnerText != null && element.InnerText.Contains("Descrição") && stGrupo.Contains("INFORMAÇÕES COMPLEMENTARES DE INTERESSE DO CONTRIBUINTE"))
                {
                    foreach (HtmlElement elemtd in element.GetElementsByTagName("td"))
                    {
                        if (elemtd != null)
                        {
                            foreach (HtmlElement elementSpan in elemtd.GetElementsByTagName("span"))
                            {
                                if (elementSpan.InnerText != null)
                                {
                                    lstCampo.Add(elementSpan.InnerText.Trim());
                                }
                                else
                                {
                                    lstCampo.Add("0");
                                }
                            }
                            if (lstCampo.Count > 0)
                            {
                                if (lstCampo[0] == "Descrição")
                                {
                                    // A later "Descrição" cell under the same section overwrites
                                    // the earlier one.
                                    nfeCab.InfAdicionais = lstCampo[1];
                                }
                            }
                            lstCampo.Clear();
                        }

                    }
                }
                // Emitter block, recognised by a label that appears only inside the emitter
                // section together with the section gate.
                if (element.InnerText != null && element.InnerText.Contains("Município da Ocorrência do Fato Gerador do ICMS") && stGrupo.Contains("Dados do Emitente"))
                {
                    GravarDadosFornecedor(element);
                }
                // The recipient block needs both its name label and the recipient section heading.
                if (element.InnerText != null && element.InnerText.Contains("Nome / Razão social") && stGrupo.Contains("Dados do Destinatário"))
                {
                    GravarDadosEmpresa(element);
                }
                // Not section-gated. Every element containing both labels produces one more item
                // in lstNfeItens.
                if (element.InnerText != null && element.InnerText.Contains("Valor(R$)") && element.InnerText.Contains("Código do Produto"))
                {
                    GravarItensNfe(element);
                }
                // Four different blocks feed GravarCabNfe. Each call only overwrites the header
                // fields whose labels it finds, so the totals come from the block gated by
                // "Totais".
                if (element.InnerText != null && stGrupo.Contains("Totais") && element.InnerText.Contains("Valor Total dos Produtos") && element.InnerText.Contains("Valor Total da NFe"))
                {
                    GravarCabNfe(element);
                }
                if (element.InnerText != null && element.InnerText.Contains("Natureza da Operação") && element.InnerText.Contains("Tipo da Operação"))
                {
                    GravarCabNfe(element);
                }
                // The protocol and environment blocks reach GravarCabNfe too. Their cells only
                // change the header when a label matches one of its branches.
                if (element.InnerText != null && element.InnerText.Contains("Ocorrência") && element.InnerText.Contains("Protocolo"))
                {
                    GravarCabNfe(element);
                }
                if (element.InnerText != null && element.InnerText.Contains("Formato de Impressão") && element.InnerText.Contains("Identificação do Ambiente"))
                {
                    GravarCabNfe(element);
                }
                // The installment block needs the "DUPLICATAS" section plus its number and
                // due-date labels.
                if (element.InnerText != null && stGrupo.Contains("DUPLICATAS") && element.InnerText.Contains("Número") && element.InnerText.Contains("Vencimento"))
                {
                    GravarCobrancaDuplicata(element);
                }
            }

            // Runs only after the whole walk, so it sees the final CRT, the header totals and
            // every item.
            if (EmitenteCrt == "1")
            {
                // The choice uses the header's ICMS total read from the "Totais" block, not the
                // individual item values.
                if (nfeCab.ValorIcms == 0)
                {
                    lstNfeItens.ForEach(l => l.CST = "41"); //não tributado 
                }
                else
                {
                    // Each item's ICMS base becomes its product value, and the header base and
                    // ICMS are rebuilt as sums. For example, items worth 100 and 50 give a header
                    // base of 150, and the header ICMS becomes the sum of the item ICMS values,
                    // replacing the figure read from "Totais".
                    lstNfeItens.ForEach(l => l.ValorBCIcms = l.ValorProd);
                    nfeCab.ValorBCIcms = lstNfeItens.Sum(l => l.ValorBCIcms);
                    nfeCab.ValorIcms = lstNfeItens.Sum(l => l.ValorIcms);
                    lstNfeItens.ForEach(l => l.CST = "00"); //Tributado 
                }
                // Applies in both branches, after the CST has been set.
                lstNfeItens.ForEach(l => l.ModBCIcms = "3"); //valor da operação
            }
            // True only when the last duplicate block parsed yielded at least one installment.
            nfeCab.BoletoNF = lstBoleto.Count > 0;
        }
        /// <summary>
        /// Reads the recipient block cell by cell into empresa and DestCnpj, using the same
        /// label/value layout as the other readers.
        /// </summary>
        private void GravarDadosEmpresa(HtmlElement ElementHtml)
        {
            HtmlElementCollection elementos;
            // One td per label/value pair. The span text is collected first, then the pair is
            // matched against the known labels.
            foreach (HtmlElement __elementtd in ElementHtml.GetElementsByTagName("td"))
            {
                if (__elementtd != null)
                {
                    foreach (HtmlElement __elementspan in __elementtd.GetElementsByTagName("span"))
                    {
                        if (__elementspan.InnerText != null)
                        {
                            lstCampo.Add(__elementspan.InnerText.Trim());
                        }
                        else
                        {
                            // A value can be drawn as an image instead of text. Its src is turned
                            // into a number through SoldarenConvertImg. A missing image or src
                            // gives "0", which keeps the label at index 0 and the value at index
                            // 1.
                            elementos = __elementtd.GetElementsByTagName("img");
                            if (elementos.Count > 0)
                            {
                                string pathImg = elementos[0].GetAttribute("src");
                                if (pathImg != null)
                                {
                                    pathImg = SoldarenConvertImg.ConverteImagemNumero(pathImg);//localizar no dicionario
                                    lstCampo.Add(pathImg);
                                }
                                else
                                {
                                    lstCampo.Add("0");
                                }
                            }
                            else
                            {
                                lstCampo.Add("0");
                            }
                        }
                    }
                    if (lstCampo.Count > 0)
                    {
                        // Labels are compared exactly, including case. This one ends in lowercase
                        // "social", while the supplier reader expects "Razão Social".
                        if (lstCampo[0] == "Nome / Razão social")
                        {
                            empresa.RazaoSocial = lstCampo[1];
                        }
                        // The recipient CNPJ is written twice: to DestCnpj for NFBaseXml and to
                        // empresa.Cnpj.
                        if (lstCampo[0] == "CNPJ")
                        {
                            DestCnpj = lstCampo[1].ValuesNumeric();
                        }
                        if (lstCampo[0] == "CNPJ")
                        {
                            empresa.Cnpj = lstCampo[1].ValuesNumeric();
                        }
                        if (lstCampo[0] == "Endereço")
                        {
                            empresa.Endereco = lstCampo[1];
                        }
                        if (lstCampo[0] == "Bairro / Distrito")
                        {
                            empresa.Bairro = lstCampo[1];
                        }
                        if (lstCampo[0] == "CEP")
                        {
                            // Only hyphens are removed, so "74000-000" becomes "74000000".
                            empresa.CEP = lstCampo[1].Replace("-", "");
                        }
                        if (lstCampo[0] == "Município")
                        {
                            // Expects "code - name". For example, "1234 - NAME" splits into two
                            // parts and gives 1234. A name that contains its own hyphen yields
                            // three parts and falls back to the fixed code.
                            string[] res = lstCampo[1].Split('-');
                            if (res.Count() == 2)
                            {
                                empresa.CodCidade = res[0].Trim().ToInt32();
                            }
                            else
                            {
                                empresa.CodCidade = 5208707;
                            }

                        }
                        if (lstCampo[0] == "Fone/Fax")
                        {
                            empresa.Telefone = lstCampo[1];
                        }
                        if (lstCampo[0] == "País")
                        {
                            // Same split as the municipality. When the text does not split into
                            // exactly two parts, a fixed country code is used.
                            string[] res = lstCampo[1].Split('-');
                            if (res.Count() == 2)
                            {
                                empresa.CodPais = res[0].Trim().ToInt32();
                            }
                            else
                            {
                                empresa.CodPais = 1058;
                            }

                        }
                        if (lstCampo[0] == "Inscrição Estadual")
                        {
                            // The state registration is stored after passing through
                            // ValuesNumeric.
                            empresa.InscEst = lstCampo[1].ValuesNumeric();
                        }
                    }
                    lstCampo.Clear();
                }
            }
        }
        /// <summary>
        /// Same cell walk and image fallback as GravarDadosEmpresa. It fills pessoaFornecedor and
        /// EmitenteCrt from the emitter block.
        /// </summary>
        private void GravarDadosFornecedor(HtmlElement ElementHtml)
        {
            HtmlElementCollection elementos;
            foreach (HtmlElement __elementtd in ElementHtml.GetElementsByTagName("td"))
            {
                if (__elementtd != null)
                {
                    foreach (HtmlElement __elementspan in __elementtd.GetElementsByTagName("span"))
                    {
                        if (__elementspan.InnerText != null)
                        {
                            lstCampo.Add(__elementspan.InnerText.Trim());
                        }
                        else
                        {
                            // A span without text may be shown as an image. Its src is run through
                            // SoldarenConvertImg, and a missing image or src falls back to "0".
                            elementos = __elementtd.GetElementsByTagName("img");
                            if (elementos.Count > 0)
                            {
                                string pathImg = elementos[0].GetAttribute("src");
                                if (pathImg != null)
                                {
                                    pathImg = SoldarenConvertImg.ConverteImagemNumero(pathImg);//localizar no dicionario
                                    lstCampo.Add(pathImg);
                                }
                                else
                                {
                                    lstCampo.Add("0");
                                }
                            }
                            else
                            {
                                lstCampo.Add("0");
                            }
                        }
                    }
                    if (lstCampo.Count > 0)
                    {
                        // Uppercase "Social" here, unlike the recipient reader, because the labels
                        // must match exactly.
                        if (lstCampo[0] == "Nome / Razão Social")
                        {
                            pessoaFornecedor.Nome = lstCampo[1];
                        }
                        if (lstCampo[0] == "CNPJ")
                        {
                            // The supplier CNPJ goes into the Cpf property of Pessoa.
                            pessoaFornecedor.Cpf = lstCampo[1].ValuesNumeric();
                        }
                        if (lstCampo[0] == "Endereço")
                        {
                            pessoaFornecedor.Endereco = lstCampo[1];
                        }
                        // The label has no spaces around the slash, unlike the recipient's "Bairro
                        // / Distrito".
                        if (lstCampo[0] == "Bairro/Distrito")
                        {
                            pessoaFornecedor.Bairro = lstCampo[1];
                        }
                        if (lstCampo[0] == "CEP")
                        {
                            pessoaFornecedor.CEP = lstCampo[1].Replace("-", "");
                        }
                        if (lstCampo[0] == "Município")
                        {
                            string[] res = lstCampo[1].Split('-');
                            if (res.Count() == 2)
                            {
                                pessoaFornecedor.CodCidade = res[0].Trim().ToInt32();
                            }
                            else
                            {
                                // Same fixed municipality fallback as the recipient reader when
                                // the text is not exactly "code - name".
                                pessoaFornecedor.CodCidade = 5208707;
                            }

                        }
                        if (lstCampo[0] == "Fone/Fax")
                        {
                            pessoaFornecedor.TelFixo = lstCampo[1];
                        }
                        if (lstCampo[0] == "UF")
                        {
                            pessoaFornecedor.UF = lstCampo[1];
                        }
                        if (lstCampo[0] == "País")
                        {
                            string[] res = lstCampo[1].Split('-');
                            if (res.Count() == 2)
                            {
                                pessoaFornecedor.CodPais = res[0].Trim().ToInt32();
                            }
                            else
                            {
                                // Unlike the recipient reader, the fallback converts the whole
                                // text with ToInt32 instead of using a fixed country code.
                                pessoaFornecedor.CodPais = lstCampo[1].ToInt32();
                            }

                        }
                        if (lstCampo[0] == "Inscrição Estadual")
                        {
                            // The state registration is stored raw in the RG property, without
                            // ValuesNumeric.
                            pessoaFornecedor.RG = lstCampo[1];
                        }
                        if (lstCampo[0] == "Código de Regime Tributário")
                        {
                            // Compared with "1" in the post-pass of LerGravarHtml.
                            EmitenteCrt = lstCampo[1].ValuesNumeric();
                        }
                    }
                    lstCampo.Clear();
                }
            }
        }
        /// <summary>
        /// Builds exactly one item per call and always adds it at the end, even when no detail
        /// table matched. The summary comes from the second table inside the element, and the
        /// details come from tables nested in the third.
        /// </summary>
        private void GravarItensNfe(HtmlElement ElementHtml)
        {
            // Tables are numbered in the order GetElementsByTagName returns them, and that order
            // includes nested tables, so the positions 2 and 3 depend on the page layout.
            var contTabela = (short)0;
            var contSpan = (short)0;
            HtmlElementCollection elementos;
            // The item takes the key and number known at this moment, which is why the key block
            // must precede the items in the collection.
            nfeItens = new NfEntradaItens() { ChaveNFE = chaveNfe, NumNF = numNF };
            foreach (HtmlElement __element in ElementHtml.GetElementsByTagName("table"))
            {
                contTabela++;
                // In the summary table, spans are counted by position: 1 is the sequence number, 2
                // is the description and 5 is the value. Other positions are ignored.
                if (contTabela == 2)
                {
                    /*tabela que possui os dados do protudos 
                    VALOR
                    SEQ ITEM
                    NOME PROD
                    */
                    contSpan = 0;
                    foreach (HtmlElement span in __element.GetElementsByTagName("span"))
                    {
                        contSpan++;
                        if (contSpan == 1)
                        {
                            nfeItens.SeqItem = span.InnerText.ToInt16();
                        }
                        if (contSpan == 2)
                        {
                            nfeItens.DescrProdFornec = span.InnerText;
                        }
                        // The value may be drawn as an image. Here the img is searched inside the
                        // span itself, and a missing image or src gives 0.
                        if (contSpan == 5)
                        {
                            if (span.InnerText != null)
                            {
                                nfeItens.ValorProd = span.InnerText.ToFloat();
                            }
                            else
                            {
                                elementos = span.GetElementsByTagName("img");
                                if (elementos.Count > 0)
                                {
                                    string pathImg = elementos[0].GetAttribute("src");
                                    if (pathImg != null)
                                    {
                                        pathImg = SoldarenConvertImg.ConverteImagemNumero(pathImg);
                                        nfeItens.ValorProd = pathImg.ToFloat();
                                    }
                                    else
                                    {
                                        nfeItens.ValorProd = 0;
                                    }
                                }
                                else
                                {
                                    nfeItens.ValorProd = 0;
                                }
                            }
                        }
                    }
                }
                if (contTabela == 3) //nova nf tem info do painel no the abaixo do atual
                {
                    // Each nested table is sorted by its text into product, ICMS, IPI or lot
                    // rules. These are independent ifs, so a table whose text matches more than
                    // one group is read by each of them.
                    foreach (HtmlElement __elementtabe in __element.GetElementsByTagName("Table"))
                    {
                        //regras produtos
                        if (__elementtabe.InnerText != null && __elementtabe.InnerText.Contains("Código do Produto")
                            && __elementtabe.InnerText.Contains("CFOP"))
                        {
                            // Same label/value cell walk as the other readers, with the image
                            // fallback taken from the td.
                            foreach (HtmlElement __elementtd in __elementtabe.GetElementsByTagName("td"))
                            {
                                if (__elementtd != null)
                                {
                                    foreach (HtmlElement __elementspan in __elementtd.GetElementsByTagName("span"))
                                    {
                                        if (__elementspan.InnerText != null)
                                        {
                                            lstCampo.Add(__elementspan.InnerText.Trim());
                                        }
                                        else
                                        {
                                            elementos = __elementtd.GetElementsByTagName("img");
                                            if (elementos.Count > 0)
                                            {
                                                string pathImg = elementos[0].GetAttribute("src");
                                                if (pathImg != null)
                                                {
                                                    pathImg = SoldarenConvertImg.ConverteImagemNumero(pathImg);
                                                    lstCampo.Add(pathImg);
                                                }
                                                else
                                                {
                                                    lstCampo.Add("0");
                                                }
                                            }
                                            else
                                            {
                                                lstCampo.Add("0");
                                            }
                                        }
                                    }
                                    if (lstCampo.Count > 0)
                                    {
                                        string ss = lstCampo[0];
                                        if (lstCampo[0] == "Código do Produto")
                                        {
                                            // Each label fills one item field. When a label
                                            // repeats, the last cell read wins.
                                            nfeItens.CodProdFornec = lstCampo[1];
                                        }
                                        if (lstCampo[0] == "Código NCM")
                                        {
                                            nfeItens.CodNCM = lstCampo[1];
                                        }
                                        if (lstCampo[0] == "CFOP")
                                        {
                                            nfeItens.CFOP = lstCampo[1];
                                        }
                                        if (lstCampo[0] == "Valor do Desconto")
                                        {
                                            nfeItens.ValorDesconto = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Outras despesas acessórias")
                                        {
                                            nfeItens.ValorOutro = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Código EAN Comercial")
                                        {
                                            nfeItens.CodBarra = lstCampo[1];
                                        }
                                        if (lstCampo[0] == "Unidade Comercial")
                                        {
                                            nfeItens.UniComer = lstCampo[1];
                                        }
                                        if (lstCampo[0] == "Quantidade Comercial")
                                        {
                                            nfeItens.QtdComer = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Valor unitário de comercialização")
                                        {
                                            nfeItens.ValorUnitComer = lstCampo[1].ToFloat();
                                        }
                                    }

                                    lstCampo.Clear();
                                }

                            }
                        }

                        //regras icms
                        if (__elementtabe.InnerText != null && (__elementtabe.InnerText.Contains("Origem da Mercadoria")
                            || __elementtabe.InnerText.Contains("Tributação do ICMS")))
                        {
                            // ICMS cells have no image fallback, so a span without text simply
                            // contributes "0".
                            foreach (HtmlElement __elementtd in __elementtabe.GetElementsByTagName("td"))
                            {
                                if (__elementtd != null)
                                {
                                    foreach (HtmlElement __elementspan in __elementtd.GetElementsByTagName("span"))
                                    {
                                        if (__elementspan.InnerText != null)
                                        {
                                            lstCampo.Add(__elementspan.InnerText.Trim());
                                        }
                                        else
                                        {
                                            lstCampo.Add("0");
                                        }
                                    }
                                    if (lstCampo.Count > 0)
                                    {
                                        string ss = lstCampo[0];
                                        if (lstCampo[0] == "Tributação do ICMS")
                                        {
                                            // The CST is stored after passing through
                                            // ValuesNumeric and is later overwritten by the
                                            // post-pass when the CRT is "1".
                                            nfeItens.CST = lstCampo[1].ValuesNumeric();
                                        }
                                        // Several label spellings map to one field so that
                                        // whichever spelling the page uses fills it. When more
                                        // than one appears, the last cell read wins.
                                        if (lstCampo[0] == "Modalidade Definição da BC do ICMS"
                                            || lstCampo[0] == "Modalidade Definição da BC ICMS NORMAL")
                                        {
                                            nfeItens.ModBCIcms = lstCampo[1].ValuesNumeric();
                                        }
                                        if (lstCampo[0] == "Base de Cálculo" || lstCampo[0] == "Base de Cálculo do ICMS Normal")
                                        {
                                            nfeItens.ValorBCIcms = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Alíquota" || lstCampo[0] == "Alíquota do ICMS Normal"
                                            || lstCampo[0] == "Alíquota ICMS Normal" || lstCampo[0] == "Alíquota aplicável de cálculo do crédito")
                                        {
                                            nfeItens.AliquotaIcms = lstCampo[1].ToFloat();
                                        }
                                        // The exact label "Valor" also lands here, so any cell
                                        // labelled just "Valor" in an ICMS-matched table sets the
                                        // item ICMS.
                                        if (lstCampo[0] == "Valor" || lstCampo[0] == "Valor do ICMS Normal"
                                            || lstCampo[0] == "Valor de crédito do ICMS")
                                        {
                                            nfeItens.ValorIcms = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Percentual Redução de BC do ICMS Normal")
                                        {
                                            nfeItens.PercRedBCIcms = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Base de Cálculo do ICMS ST")
                                        {
                                            nfeItens.ValorBCSubstTrib = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Alíquota do ICMS ST")
                                        {
                                            nfeItens.AliquotaIcmsSubstTrib = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Valor do ICMS ST")
                                        {
                                            nfeItens.ValorIcmsSubstTrib = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Modalidade Definição da BC ICMS ST")
                                        {
                                            nfeItens.ModBCST = lstCampo[1].ValuesNumeric();
                                        }
                                        if (lstCampo[0] == "Origem da Mercadoria")
                                        {
                                            // Only the result of Left(1) on the text is kept as
                                            // the origin.
                                            nfeItens.Origem = lstCampo[1].Left(1);
                                        }
                                        // Writes the same field as "Modalidade Definição da BC
                                        // ICMS ST". Whichever of the two is read later wins.
                                        if (lstCampo[0] == "Modalidade")
                                        {
                                            nfeItens.ModBCST = lstCampo[1].ValuesNumeric();
                                        }
                                    }
                                    lstCampo.Clear();
                                }

                            }
                        }

                        //regras ipi
                        if (__elementtabe.InnerText != null && __elementtabe.InnerText.Contains("Código de Enquadramento") && __elementtabe.InnerText.Contains("CST"))
                        {
                            // Entered only for tables containing both "Código de Enquadramento"
                            // and "CST". That keeps its "Base de Cálculo" and "Alíquota" cells
                            // apart from the ICMS fields.
                            foreach (HtmlElement __elementtd in __elementtabe.GetElementsByTagName("td"))
                            {
                                if (__elementtd != null)
                                {
                                    foreach (HtmlElement __elementspan in __elementtd.GetElementsByTagName("span"))
                                    {
                                        if (__elementspan.InnerText != null)
                                        {
                                            lstCampo.Add(__elementspan.InnerText.Trim());
                                        }
                                        else
                                        {
                                            lstCampo.Add("0");
                                        }
                                    }
                                    if (lstCampo.Count > 0)
                                    {
                                        // Labels here are exact. A cell whose label differs from
                                        // these four leaves the IPI fields untouched.
                                        if (lstCampo[0] == "Base de Cálculo")
                                        {
                                            nfeItens.IpiBaseCalculo = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Alíquota")
                                        {
                                            nfeItens.IpiAliquota = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Valor IPI")
                                        {
                                            nfeItens.IpiValor = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "CST")
                                        {
                                            nfeItens.IpiCST = lstCampo[1].ValuesNumeric();
                                        }

                                    }
                                    lstCampo.Clear();
                                }

                            }
                        }

                        //lotes
                        if (__elementtabe.InnerText != null && __elementtabe.InnerText.Contains("Nro. do Lote") && __elementtabe.InnerText.Contains("Quant. produto no lote"))
                        {
                            // One lot per matching table. The product code is taken now and copied
                            // again after the cells are read.
                            loteProduto = new NfEntradaProdLotes { CodProdFornec = nfeItens.CodProdFornec };

                            foreach (HtmlElement __elementtd in __elementtabe.GetElementsByTagName("td"))
                            {
                                if (__elementtd != null)
                                {
                                    foreach (HtmlElement __elementspan in __elementtd.GetElementsByTagName("span"))
                                    {
                                        if (__elementspan.InnerText != null)
                                        {
                                            lstCampo.Add(__elementspan.InnerText.Trim());
                                        }
                                        else
                                        {
                                            lstCampo.Add("0");
                                        }
                                    }
                                    if (lstCampo.Count > 0)
                                    {
                                        if (lstCampo[0] == "Nro. do Lote")
                                        {
                                            loteProduto.NumLote = lstCampo[1];
                                        }
                                        if (lstCampo[0] == "Quant. produto no lote")
                                        {
                                            loteProduto.QuantLote = lstCampo[1].ToFloat();
                                        }
                                        if (lstCampo[0] == "Data de fabricação")
                                        {
                                            loteProduto.DataFabr = lstCampo[1].ToDateTime();
                                        }
                                        if (lstCampo[0] == "Data de validade")
                                        {
                                            loteProduto.DataValidade = lstCampo[1].ToDateTime();
                                        }
                                        if (lstCampo[0] == "Preço Máximo Consumidor")
                                        {
                                            loteProduto.PrecoMaximo = lstCampo[1].ToFloat();
                                        }
                                    }
                                    lstCampo.Clear();
                                }

                            }
                            // Copying the item's identity after reading lets the lot pick up any
                            // codes the product table set earlier in this loop, which links the
                            // lot to its item.
                            loteProduto.SeqItem = nfeItens.SeqItem;
                            loteProduto.ChaveNFE = chaveNfe;
                            loteProduto.CodBarra = nfeItens.CodBarra;
                            loteProduto.CodProdFornec = nfeItens.CodProdFornec;
                            loteProduto.NumNF = numNF;
                            // Lots are kept in a separate flat list, tied to their items only
                            // through these copied fields.
                            lstLotesProduto.Add(loteProduto);
                        }
                    }
                }
            }
            // Added even when the detail tables were missing, in which case the item carries only
            // its summary fields.
            lstNfeItens.Add(nfeItens);
        }
        /// <summary>
        /// Called for several blocks. Each call first re-copies the key, number, emission date and
        /// series, so the header always ends with the latest values of those fields.
        /// </summary>
        private void GravarCabNfe(HtmlElement ElementHtml)
        {
            nfeCab.ChaveNFE = chaveNfe;
            nfeCab.NumNF = numNF;
            nfeCab.DataEmissao = dataEmissao;
            nfeCab.SerieNF = serie;
            HtmlElementCollection elementos;
            // Same cell walk and image fallback as the supplier and recipient readers.
            foreach (HtmlElement __elementtd in ElementHtml.GetElementsByTagName("td"))
            {
                if (__elementtd != null)
                {
                    foreach (HtmlElement __elementspan in __elementtd.GetElementsByTagName("span"))
                    {
                        if (__elementspan.InnerText != null)
                        {
                            lstCampo.Add(__elementspan.InnerText.Trim());
                        }
                        else
                        {
                            elementos = __elementtd.GetElementsByTagName("img");
                            if (elementos.Count > 0)
                            {
                                string pathImg = elementos[0].GetAttribute("src");
                                if (pathImg != null)
                                {
                                    pathImg = SoldarenConvertImg.ConverteImagemNumero(pathImg);//localizar no dicionario
                                    lstCampo.Add(pathImg);
                                }
                                else
                                {
                                    lstCampo.Add("0");
                                }
                            }
                            else
                            {
                                lstCampo.Add("0");
                            }
                        }
                    }
                    if (lstCampo.Count > 0)
                    {
                        // Labels must match exactly. Cells with other labels in the same block
                        // leave the header unchanged.
                        if (lstCampo[0] == "Base de Cálculo ICMS")
                        {
                            nfeCab.ValorBCIcms = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Valor do ICMS")
                        {
                            nfeCab.ValorIcms = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Base de Cálculo ICMS ST")
                        {
                            nfeCab.ValorBCSubstTrib = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Valor ICMS Substituição")
                        {
                            nfeCab.ValorIcmsSubstTrib = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Valor Total dos Produtos")
                        {
                            nfeCab.ValorProd = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Valor do Frete")
                        {
                            nfeCab.ValorFrete = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Valor do Seguro")
                        {
                            nfeCab.ValorSeguro = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Outras Despesas Acessórias")
                        {
                            nfeCab.ValorOutro = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Valor Total do IPI")
                        {
                            nfeCab.ValorIpi = lstCampo[1].ToFloat();
                        }
                        // The grand total is read as printed and is not checked against the other
                        // totals.
                        if (lstCampo[0] == "Valor Total da NFe")
                        {
                            nfeCab.TotalNF = lstCampo[1].ToFloat();
                        }
                        if (lstCampo[0] == "Valor Total dos Descontos")
                        {
                            nfeCab.ValorDesconto = lstCampo[1].ToFloat();
                        }
                    }
                    lstCampo.Clear();
                }

            }
        }
        /// <summary>
        /// Reads installments by counting spans marked with the linha class in groups of three: the
        /// first is skipped, the second is the due date and the third is the value. For example,
        /// six such spans give two installments, numbered 1 and 2.
        /// </summary>
        private void GravarCobrancaDuplicata(HtmlElement ElementHtml)
        {
            int colunaDados = 0;
            int parcelas = 0;
            boleto = new NfEntradaBoletoItens { ChaveNfe = chaveNfe, DataEmissao = dataEmissao };
            // The list is replaced on every call, so only the installments from the last duplicate
            // block parsed remain.
            lstBoleto = new List<NfEntradaBoletoItens>();
            foreach (HtmlElement __elementspan in ElementHtml.GetElementsByTagName("span"))
            {
                // Only spans whose outer HTML contains this exact text are counted. All other
                // spans are ignored and do not move the counter.
                if (__elementspan.OuterHtml.Contains("<SPAN class=linha>"))
                {
                    colunaDados++;
                    if (colunaDados == 2)
                    {
                        // The due date is read from the second span of the group.
                        boleto.Vencimento = __elementspan.InnerText.ToDateTime();
                    }
                    if (colunaDados == 3)
                    {
                        // The third span completes an installment. Its number is the running count
                        // within this call.
                        parcelas++;
                        boleto.Valor = __elementspan.InnerText.ToFloat();
                        boleto.NumParcela = parcelas;
                        lstBoleto.Add(boleto);
                        // A fresh installment and a reset counter start the next group of three
                        // spans.
                        boleto = new NfEntradaBoletoItens { ChaveNfe = chaveNfe, DataEmissao = dataEmissao };
                        colunaDados = 0;
                    }
                }
            }
        }

    }
}
