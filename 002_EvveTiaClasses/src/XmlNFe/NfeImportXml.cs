/*
 * Reads a processed NF-e invoice XML and turns it into entry-invoice records: a header, one item
 * per soldaren element with its batch rows, the issuer as a Pessoa, one boleto row per cobr/dup,
 * and the transport data. A constructor loads the XML and runs LerGravarXml once. LerGravarXml
 * removes default namespace declarations so plain XPath paths match, and reads scalar header
 * values into fields. It then builds tag-to-property maps from each entity's column metadata and
 * fills each record by reflection through GetTypeValueXml. Item parsing relies on the shared
 * fields registroNoSoldaren and registroLoteProduto, which several helpers write in a fixed order.
 * NFBaseXml hands out the results; most methods catch XmlException and drop its message, keeping
 * whatever was filled so far.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Produtos;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Numerics;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;

namespace EvveTia.Classes.XmlNFe
{
    /// <summary>
    /// Holds the parsing state for one XML; each instance is filled once, by its constructor.
    /// </summary>
    public class NfeImportXml
    {
        /// <summary>
        /// Defaults to "0" so the length check in LerGravarXml falls back to the infNFe Id when no
        /// protocol key is present.
        /// </summary>
        private string chaveNfe = "0";
        private string numNF = "0";
        private string serie = "1";
        private DateTime dataEmissao;
        /// <summary>
        /// Cnpj Emitente
        /// </summary>
        private string cnpjEmitente = "0";

        private string modFrete= "0";
        private string EmitenteCrt= "0";
        private string DestCnpj = "0";
        private string NatOperacao = string.Empty;
        /// <summary>
        /// Running installment counter; each GravarCobrancaDuplicata call increments it first, so
        /// dups are numbered 1, 2, 3 in document order.
        /// </summary>
        private int numParcela = 0;
        private string InfAdicionais = string.Empty;
        private Pessoa pessoaFornecedor;
        private NfEntradaCab nfeCab;
        /// <summary>
        /// The item GravarItensNfe is currently building; GravarItensNoSoldaren writes into it, and
        /// the lot helpers copy its codes and SeqItem.
        /// </summary>
        private NfEntradaItens registroNoSoldaren;
        /// <summary>
        /// The lot row currently being filled; a new instance is created before GravarLotesProduto
        /// or for each rastro, then appended to lstLotesProduto.
        /// </summary>
        private NfEntradaProdLotes registroLoteProduto;
        private NFEntradaTransporte transporte;
        private List<NfEntradaItens> lstNfeItens;
        private List<NfEntradaProdLotes> lstLotesProduto;
        private List<NfEntradaBoletoItens> lstBoleto;

        /// <summary>
        /// Each map goes from an XML tag name (CAMPO_NFE) to the property name (NOME) on its
        /// entity; FieldsClass builds them in LerGravarXml before any Gravar method reads them.
        /// </summary>
        private Dictionary<string, string> dicFieldsNfCab;
        private Dictionary<string, string> dicFieldsNfItens;
        private Dictionary<string, string> dicFieldsLotesProd;
        private Dictionary<string, string> dicFieldsBoleto;
        private Dictionary<string, string> dicFieldsPessoa;
        private Dictionary<string, string> dicFieldsTransporte;

        /// <summary>
        /// Returns true only when there is at least one soldaren, emit, dest, ide/nNF and protNFe
        /// chNFe element; a malformed file gives false through the XmlException handler, while
        /// other exceptions, such as a missing file, propagate.
        /// </summary>
        public static bool ValidarXmlNfe(string PathXml)
        {
            try
            {
                var xmlToValidate = XDocument.Load(PathXml);
                // Strips default namespace declarations so the unprefixed XPath paths below match
                // the elements.
                var xDoc = XDocument.Parse(Regex.Replace(xmlToValidate.ToString(), "xmlns=\".+\"", String.Empty));

                var listSoldarenNfe = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/soldaren").Count();
                var listEmitNfe = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit").Count();
                var listDestNfe = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/dest").Count();
                var listNumeroNFe = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/nNF").Count();
                var listChaveNfe = xDoc.XPathSelectElements("nfeProc/protNFe/infProt/chNFe").Count();

                return listSoldarenNfe == 0 || listEmitNfe == 0 || listDestNfe == 0 || listNumeroNFe == 0 || listChaveNfe == 0 ? false : true;
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
                return false;
            }
        }

        /// <summary>
        /// Parses at once; an XmlException leaves the records null or at their defaults, and
        /// NFBaseXml returns them as they are.
        /// </summary>
        public NfeImportXml(string pathXml)
        {
            try
            {
                LerGravarXml(XDocument.Load(pathXml));
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Same flow for an already loaded XmlDocument, re-parsed from its OuterXml into an
        /// XDocument.
        /// </summary>
        public NfeImportXml(XmlDocument doc)
        {
            try
            {          
                LerGravarXml(XDocument.Parse(doc.OuterXml));
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Packs the parsed results; the lists and records are the instances held here, not copies.
        /// lstBoleto stays null when there is no cobr/dup, and transporte is null when there is no
        /// transporta.
        /// </summary>
        public NfeBaseXml NFBaseXml()
        {
            return new NfeBaseXml
            {
                EmitenteCrt = EmitenteCrt,
                DestCnpj = DestCnpj,
                NatOperacao=NatOperacao,
                NfeCab = nfeCab,
                NfeItens = lstNfeItens,
                LotesProduto = lstLotesProduto,
                PessoaFornecedor = pessoaFornecedor,
                Boletos = lstBoleto,
                Transporte = transporte
            };
        }

        /// <summary>
        /// Steps run in an order the helpers depend on. Scalar header values come first, because
        /// the header, item, lot and boleto builders copy chaveNfe, numNF and dataEmissao. Then
        /// come the field maps, then supplier, header, items, boletos and transport, and last the
        /// CRT-based adjustments that need both nfeCab and the item list.
        /// </summary>
        private void LerGravarXml(XDocument XmlDocument)
        {
            try
            {
                var xDoc = XDocument.Parse(Regex.Replace(XmlDocument.ToString(), "xmlns=\".+\"", String.Empty));
                XmlDocument doc = new XmlDocument();

                IEnumerable<XElement> element = xDoc.XPathSelectElements("nfeProc/NFe");
                IEnumerable<XElement> soldarenElements = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/soldaren");
                IEnumerable<XElement> icmsTtoElement = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/total/ICMSTot");
                IEnumerable<XElement> transpElement = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/transp/transporta");
                IEnumerable<XElement> volElement = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/transp/vol");
                IEnumerable<XElement> veicElement = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/transp/veicTransp");                
                IEnumerable<XElement> CobrDupList = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/cobr/dup");
                IEnumerable<XElement> emitElement = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit");
                
                // Layout version taken from the versao attribute of infNFe; only "4.00" sends
                // batch data through the rastro/med path in GravarItensNfe.
                string version = "4.00";
                foreach (var item in element.Elements())
                {
                    if (item.Name.LocalName == "infNFe")
                    {
                        version = item.Attribute("versao").Value;
                        break;
                    }
                }

                if (xDoc.XPathSelectElements("nfeProc/protNFe/infProt/chNFe").Count() > 0)
                {
                    chaveNfe = xDoc.XPathSelectElements("nfeProc/protNFe/infProt/chNFe").FirstOrDefault().Value;
                }
                // A missing or short protocol key falls back to the infNFe Id minus its first
                // three characters; an Id of 47 characters leaves a 44-character key.
                if (chaveNfe.Length < 44)
                {
                    var tempId = xDoc.XPathSelectElements("nfeProc/NFe/infNFe").Attributes("Id").FirstOrDefault().Value;
                    tempId = tempId.Remove(0, 3);
                    chaveNfe = tempId;
                }

                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/nNF").Count() > 0)
                {
                    numNF = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/nNF").FirstOrDefault().Value;
                }

                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/serie").Count() > 0)
                {
                    serie = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/serie").FirstOrDefault().Value;
                }

                // dEmi is tried before dhEmi. The dhEmi branch formats to dd/MM/yyyy before
                // converting back, so the time of day is dropped. With neither tag, today's date
                // is used.
                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/dEmi").Count() > 0)
                {
                    dataEmissao = Convert.ToDateTime(xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/dEmi").FirstOrDefault().Value);
                }
                else if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/dhEmi").Count() > 0)
                {
                    dataEmissao = Convert.ToDateTime(xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/dhEmi").FirstOrDefault().Value).ToString("dd/MM/yyyy").ToDateTime();
                }
                else
                {
                    dataEmissao = DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
                }

                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit/CNPJ").Count() > 0)
                {
                    cnpjEmitente = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit/CNPJ").FirstOrDefault().Value;
                }

                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/transp/modFrete").Count() > 0)
                {
                    modFrete = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/transp/modFrete").FirstOrDefault().Value;
                }

                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/infAdic/infCpl").Count() > 0)
                {
                    InfAdicionais = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/infAdic/infCpl").FirstOrDefault().Value;
                }


                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/natOp").Count() > 0)
                {
                    NatOperacao = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/ide/natOp").FirstOrDefault().Value;
                }

                // The maps must exist before any Gravar call below; FieldsClass throws if two
                // columns of one entity share a CAMPO_NFE.
                dicFieldsNfCab = FieldsClass(new NfEntradaCab());
                dicFieldsNfItens = FieldsClass(new NfEntradaItens());
                dicFieldsLotesProd = FieldsClass(new NfEntradaProdLotes());
                dicFieldsBoleto = FieldsClass(new NfEntradaBoletoItens());
                dicFieldsPessoa = FieldsClass(new Pessoa());
                dicFieldsTransporte = FieldsClass(new NFEntradaTransporte());

                if (Convert.ToInt32(emitElement.Count()) > 0)
                {
                    // Both locations are read; when emit/CRT exists, it overrides the value taken
                    // from enderEmit/CRT.
                    if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit/enderEmit/CRT").Count()>0)
                    {
                        EmitenteCrt = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit/enderEmit/CRT").FirstOrDefault().Value;
                    }
                    if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit/CRT").Count() > 0)
                    {
                        EmitenteCrt = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/emit/CRT").FirstOrDefault().Value;
                    }
                    GravarDadosFornecedor(emitElement);
                }

                // A CNPJ takes precedence; a recipient identified by CPF has that number stored in
                // the same field.
                if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/dest/CNPJ").Count() > 0)
                {
                    DestCnpj = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/dest/CNPJ").FirstOrDefault().Value;
                }
                else if (xDoc.XPathSelectElements("nfeProc/NFe/infNFe/dest/CPF").Count() > 0)
                {
                    DestCnpj = xDoc.XPathSelectElements("nfeProc/NFe/infNFe/dest/CPF").FirstOrDefault().Value;
                }

                // nfeCab is created only here, from ICMSTot; BoletoNF records whether any cobr/dup
                // element was present.
                if (icmsTtoElement.Count() > 0)
                {
                    GravarCabNfe(icmsTtoElement);
                    if(Convert.ToInt32(CobrDupList.Count())>0)
                    {
                        nfeCab.BoletoNF = true;
                    }else
                    {
                        nfeCab.BoletoNF = false;
                    }
                }

                // The lists are created only when some soldaren has child elements; each item is
                // parsed from its own string copy, with its nItem attribute becoming SeqItem.
                if (soldarenElements.Elements().Count() > 0)
                {
                    lstNfeItens = new List<NfEntradaItens>();
                    lstLotesProduto = new List<NfEntradaProdLotes>();
                    foreach (var listSoldaren in soldarenElements)
                    {
                        var nItem = Convert.ToInt32(listSoldaren.Attributes("nItem").FirstOrDefault().Value);                     
                        GravarItensNfe(listSoldaren.ToString(), nItem, version);
                    }
                }

                // Each dup adds one boleto row, and the order of these elements sets NumParcela.
                if (CobrDupList.Count() > 0)
                {
                    lstBoleto = new List<NfEntradaBoletoItens>();
                    foreach(var boletoDups in CobrDupList)
                    {
                        GravarCobrancaDuplicata(boletoDups.ToString());
                    }
                }

                // Transport is built only when transporta exists; vol or veicTransp alone leave
                // transporte null.
                if (transpElement.Count() > 0)
                {
                    GravarDadosTransportes(transpElement, volElement, veicElement);
                }
                else
                {
                    transporte = null;
                }

                // For CRT "1", each item's ICMS base becomes its product value and the header
                // totals are re-summed from the items. For example, items with ValorProd 100 and
                // 50 give a header ValorBCIcms of 150. ModBCIcms is then set to "3" on every item.
                if (EmitenteCrt == "1")
                {
                    lstNfeItens.ForEach(l => l.ValorBCIcms= l.ValorProd);
                    nfeCab.ValorBCIcms = lstNfeItens.Sum(l => l.ValorBCIcms);
                    nfeCab.ValorIcms = lstNfeItens.Sum(l => l.ValorIcms);
                    lstNfeItens.ForEach(l => l.ModBCIcms = "3");
                }

                nfeCab.RegimeTrib = EmitenteCrt.ToInt32();
                // CRT "3" gives situation "00"; any other CRT value, including the default "0",
                // gives "08".
                nfeCab.CodSituacaoNF = (EmitenteCrt == "3") ? "00" : "08";

            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Seeds the header with the values already read from ide, protNFe and infAdic, then maps
        /// each ICMSTot child whose tag is in dicFieldsNfCab onto the property with the mapped
        /// name.
        /// </summary>
        private void GravarCabNfe(IEnumerable<XElement> xElement)
        {
            try
            {
                NfEntradaCab nfeC = new NfEntradaCab()
                {
                    ChaveNFE=chaveNfe, NumNF=numNF,
                    SerieNF=serie, DataEmissao=dataEmissao,
                    InfAdicionais=InfAdicionais                   
                };

                foreach (XElement item in xElement.Elements())
                {
                    if (this.dicFieldsNfCab.ContainsKey(item.Name.LocalName))
                    {
                        PropertyInfo PropertyInfo = typeof(NfEntradaCab).GetProperty(this.dicFieldsNfCab[item.Name.LocalName]);
                        PropertyInfo.SetValue(nfeC, GetTypeValueXml(PropertyInfo.PropertyType, item.Value));                        
                    }
                }

                nfeCab = nfeC;
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Used only for layouts other than 4.00, where lot data sits directly under med; it writes
        /// into registroLoteProduto, which the caller creates and appends.
        /// </summary>
        private void GravarLotesProduto(IEnumerable<XElement> lstElement)
        {
            try
            {        
                foreach (var item in lstElement)
                {
                    object valor;
                    // qLote may carry decimals. After the dot is swapped for a comma, the text is
                    // converted to decimal and then to int, which rounds to the nearest integer
                    // with halves going to even: a parsed 2.5 gives 2 and 3.5 gives 4.
                    if (item.Name.LocalName == "qLote")
                    {
                        decimal dec = Convert.ToDecimal(item.Value.Replace(".", ","));
                        valor = Convert.ToInt32(dec);
                    }
                    else
                    {
                        valor = item.Value;
                    }
                    if (this.dicFieldsLotesProd.ContainsKey(item.Name.LocalName))
                    {
                        PropertyInfo prop2 = typeof(NfEntradaProdLotes).GetProperty(this.dicFieldsLotesProd[ item.Name.LocalName]);
                        prop2.SetValue(registroLoteProduto, GetTypeValueXml(prop2.PropertyType, valor.ToString()));
                        // Link fields are copied from the current item. registroNoSoldaren must already
                        // hold CodProdFornec and CodBarra, which is why prod is scanned before
                        // batches are read.
                        registroLoteProduto.CodProdFornec = registroNoSoldaren.CodProdFornec;
                        registroLoteProduto.CodBarra  = registroNoSoldaren.CodBarra;
                        registroLoteProduto.ChaveNFE = chaveNfe;
                        registroLoteProduto.NumNF = numNF;
                        registroLoteProduto.CodProduto = 0;
                        registroLoteProduto.SeqItem = registroNoSoldaren.SeqItem;
                    }

                }
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Creates one lot per rastro element and appends it even when no child tag maps; each
        /// mapped child sets a lot field and also copies the current item's codes, key and SeqItem.
        /// </summary>
        private void GravarLoteProdutoRastro(XElement no, int sequencia)
        {
            if (no.Name.LocalName == "rastro")
            {
                registroLoteProduto = new NfEntradaProdLotes();
                foreach (var item in no.Elements())
                {
                    object valor =null;
                    if (this.dicFieldsLotesProd.ContainsKey(item.Name.LocalName))
                    {
                        if (item.Name.LocalName == "qLote")
                        {
                            decimal dec = Convert.ToDecimal(item.Value.Replace(".", ","));
                            valor = Convert.ToInt32(dec);
                        }
                        else
                        {
                            valor = item.Value;
                        }

                        PropertyInfo prop2 = typeof(NfEntradaProdLotes).GetProperty(this.dicFieldsLotesProd[item.Name.LocalName]);
                        prop2.SetValue(registroLoteProduto, GetTypeValueXml(prop2.PropertyType, valor.ToString()));
                        registroLoteProduto.CodProdFornec = registroNoSoldaren.CodProdFornec;
                        registroLoteProduto.CodBarra = registroNoSoldaren.CodBarra;
                        registroLoteProduto.ChaveNFE = chaveNfe;
                        registroLoteProduto.NumNF = numNF;
                        registroLoteProduto.CodProduto = 0;
                        registroLoteProduto.SeqItem = registroNoSoldaren.SeqItem;
                    }
                  
                }
                lstLotesProduto.Add(registroLoteProduto);
            }
        }
        
        /// <summary>
        /// Applies med data to every lot already stored under this item's SeqItem, so the rastro
        /// lots must be recorded first; an item with med but no rastro changes nothing.
        /// </summary>
        private void GravarLoteProdutoMed(XElement lstElement, int sequencia)
        {
            try
            {
                foreach (var item in lstElement.Elements())
                {
                    if (this.dicFieldsLotesProd.ContainsKey(item.Name.LocalName))
                    {
                        if (item.Name.LocalName == "cProdANVISA")
                        {
                            // Every lot of this item receives the same ANVISA code.
                            lstLotesProduto.Where(w => w.SeqItem == sequencia).ToList().ForEach(s => s.CodProdAnvisa = item.Value);
                        }

                        if (item.Name.LocalName == "vPMC")
                        {
                            // Swaps the dot for a comma before ToFloat, so "12.50" is passed on as
                            // "12,50".
                            var pmax = item.Value.Replace(".", ",").ToFloat();
                            lstLotesProduto.Where(w => w.SeqItem == sequencia).ToList().ForEach(s => s.PrecoMaximo = pmax);
                        }
                    }

                }
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Returns the first 15 digits of a GUID read as a large number. The start index works out
        /// to 15 and the count to Length minus 15, so a 38-digit value loses its last 23 digits.
        /// </summary>
        private string GetRandom()
        {
            var random = RandomizarLong(Guid.NewGuid()).ToString();
            return random.Remove(random.Length - (random.Length - 15), random.Length - 15);
        }

        /// <summary>
        /// Builds one NfEntradaItens from a soldaren element. The order is: prod codes, then batch rows,
        /// then the remaining prod fields, ICMS and IPI, and finally the barcode fallback. The item
        /// is added last.
        /// </summary>
        private void GravarItensNfe(string parseSoldaren, int idSoldaren, string versao)
        {
            try
            {
                var tributo = string.Empty;
                var xml = XElement.Parse(parseSoldaren);               
                var itensSoldarenList = xml.XPathSelectElements("prod");
                var rastroList = xml.XPathSelectElements("prod/rastro");
                var medList = xml.XPathSelectElements("prod/med");
                var considIcms = xml.XPathSelectElements("imposto/ICMS");
                var considIpi = xml.XPathSelectElements("imposto/IPI/IPITrib").Elements();

                registroNoSoldaren = new NfEntradaItens()
                {
                    ChaveNFE = chaveNfe,
                    NumNF = numNF,
                    SeqItem = idSoldaren,
                };


                string codProdxml = "0";
                // cEAN sets the barcode, and cEANTrib replaces it only with a 13-character value
                // that lacks "SEM GTIN". After either one, a value containing "SEM GTIN" in any
                // letter case, or shorter than 8 characters, is swapped for a 15-digit GetRandom
                // code.
                foreach (var item in itensSoldarenList.Elements())
                {
                    if (item.Name.LocalName == "cProd")
                    {
                        registroNoSoldaren.CodProdFornec = item.Value;
                        codProdxml = item.Value;
                    }

                    if (item.Name.LocalName == "cEAN")
                    {
                        if (item.Name.LocalName == "cProd")
                        {
                            registroNoSoldaren.CodProdFornec = item.Value;
                        }
                        registroNoSoldaren.CodBarra = item.Value;

                        if (registroNoSoldaren.CodBarra.ToUpper().Contains("SEM GTIN") || registroNoSoldaren.CodBarra.Length < 8)
                        {
                            var codBarra = GetRandom();
                            // A new code is drawn only while the candidate matches the barcode of
                            // an item already in lstNfeItens and VerificaCodBarra also reports it.
                            while (lstNfeItens.Find(i => i.CodBarra.Equals(codBarra)) != null && VerificaCodBarra(codBarra))
                            {
                                codBarra = GetRandom();
                            }
                            registroNoSoldaren.CodBarra = codBarra;                            
                        }
                    }

                    if (item.Name.LocalName == "cEANTrib")
                    {
                        if (item.Value.Length == 13 && !item.Value.ToUpper().Contains("SEM GTIN"))
                        {
                            registroNoSoldaren.CodBarra = item.Value;
                        }

                        // Runs even when cEANTrib was not taken, rechecking the barcode kept from
                        // cEAN.
                        if (registroNoSoldaren.CodBarra.ToUpper().Contains("SEM GTIN") || registroNoSoldaren.CodBarra.Length < 8)
                        {
                          
                            var codBarra = GetRandom();
                            while (lstNfeItens.Find(i => i.CodBarra.Equals(codBarra)) != null && VerificaCodBarra(codBarra))
                            {
                                codBarra = GetRandom();
                            }
                            registroNoSoldaren.CodBarra = codBarra;
                        }
                    }
                }
                // For 4.00, every rastro becomes a lot before any med is applied, because
                // GravarLoteProdutoMed only updates existing lots of this SeqItem; older layouts
                // build one lot per med element instead.
                if (versao == "4.00")
                {
                    foreach (var rastro in rastroList)
                    {                      
                        GravarLoteProdutoRastro(rastro, idSoldaren);
                    }

                    foreach (var med in medList)
                    {
                        GravarLoteProdutoMed(med, idSoldaren);
                    }
                }
                else
                {
                    foreach (var med in medList)
                    {
                        if (med.Name.LocalName == "med")
                        {
                            registroLoteProduto = new NfEntradaProdLotes();
                            GravarLotesProduto(med.Elements());
                            lstLotesProduto.Add(registroLoteProduto);
                        }
                    }
                }

                // Maps the remaining prod children by tag name, which can overwrite values set
                // above when their tags are in dicFieldsNfItens.
                GravarItensNoSoldaren(itensSoldarenList.Elements());

                // Each ICMS child is a tax-situation group. Its own children are mapped, with
                // Simples Nacional tags renamed in GravarItensNoSoldaren.
                foreach (var consIcms in considIcms.Elements())
                {
                    XElement icms = XElement.Parse(consIcms.ToString());
                    GravarItensNoSoldaren(consIcms.Elements());                 
                }

                // IPITrib tags get an "IPI" prefix before lookup, so vBC here is looked up as
                // IPIvBC and kept apart from the ICMS vBC mapping.
                foreach (var ipi in considIpi)
                {
                    if (this.dicFieldsNfItens.ContainsKey("IPI" + ipi.Name.LocalName))
                    {
                        PropertyInfo prop2 = typeof(NfEntradaItens).GetProperty(this.dicFieldsNfItens["IPI" + ipi.Name.LocalName]);
                        prop2.SetValue(registroNoSoldaren, GetTypeValueXml(prop2.PropertyType, ipi.Value));
                    }

                }
                // "S" when the item has a PIS-by-rate group with vPIS, "N" otherwise.
                registroNoSoldaren.PisCofins = xml.XPathSelectElements("imposto/PIS/PISAliq/vPIS").Any() ? "S" : "N";

                // Runs again because GravarItensNoSoldaren may have written a "SEM GTIN" or short cEAN
                // back onto the item.
                if (registroNoSoldaren.CodBarra.ToUpper().Contains("SEM GTIN") || registroNoSoldaren.CodBarra.Length < 8)
                {

                    var codBarra = GetRandom();
                    while (lstNfeItens.Find(i => i.CodBarra.Equals(codBarra)) != null && VerificaCodBarra(codBarra))
                    {
                        codBarra = GetRandom();
                    }
                    registroNoSoldaren.CodBarra = codBarra;
                    if (registroNoSoldaren.CodBarra.Length>15)
                    {
                        string cbNew = registroNoSoldaren.CodBarra.Remove(14,registroNoSoldaren.CodBarra.Length);
                        registroNoSoldaren.CodBarra=cbNew.Replace(".", "").Replace(",", "");
                    }
                    // Find updates only the first lot with this SeqItem; any other lots of the
                    // item keep the earlier barcode.
                    var pLote = lstLotesProduto.Find(o => o.SeqItem == registroNoSoldaren.SeqItem);
                    if (pLote != null)
                    {
                        pLote.CodBarra = registroNoSoldaren.CodBarra;
                    }
                }
                // The item is appended last, so the uniqueness loops above compare only against
                // earlier items.
                lstNfeItens.Add(registroNoSoldaren);
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Simples Nacional tags are renamed to their regular ICMS counterparts so they fill the
        /// same properties: CSOSN to CST, pCredSN to pICMS, vCredICMSSN to vICMS. Tags not in the
        /// map, and mapped names with no matching property, are skipped.
        /// </summary>
        private void GravarItensNoSoldaren(IEnumerable<XElement> lstElement)
        {
            try
            {
                foreach (var item in lstElement)
                {
                  
                    string value = "";
                    switch (item.Name.LocalName)
                    {
                        case "CSOSN":
                            value = "CST";
                            break;

                        case "pCredSN":
                            value = "pICMS";
                            break;

                        case "vCredICMSSN":
                            value = "vICMS";
                            break;
                        default:
                            value = item.Name.LocalName;
                            break;
                    }

                    if (this.dicFieldsNfItens.ContainsKey(value))
                    {
                        PropertyInfo prop2 = typeof(NfEntradaItens).GetProperty(this.dicFieldsNfItens[value]);
                        if(prop2!=null)
                            prop2.SetValue(registroNoSoldaren, GetTypeValueXml(prop2.PropertyType, item.Value));
                    }

                }
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Maps direct emit children first and enderEmit children second, so a tag mapped at both
        /// levels ends up with the address value.
        /// </summary>
        private void GravarDadosFornecedor(IEnumerable<XElement> lstElement)
        {
            try
            {
                string municipio = string.Empty;
                var enderEmit = lstElement.Elements().Where(cri => cri.Name == "enderEmit");
                Pessoa pfor = new Pessoa();
                foreach (var item in lstElement.Elements())
                {
                    if (this.dicFieldsPessoa.ContainsKey(item.Name.LocalName))
                    {
                        PropertyInfo prop2 = typeof(Pessoa).GetProperty(this.dicFieldsPessoa[item.Name.LocalName]);
                        prop2.SetValue(pfor, GetTypeValueXml(prop2.PropertyType, item.Value));
                    }

                }

                foreach (var emit in enderEmit.Elements())
                {
                    if (this.dicFieldsPessoa.ContainsKey(emit.Name.LocalName))
                    {
                        PropertyInfo prop2 = typeof(Pessoa).GetProperty(this.dicFieldsPessoa[emit.Name.LocalName]);
                        prop2.SetValue(pfor, GetTypeValueXml(prop2.PropertyType, emit.Value));
                    }
                }

                pessoaFornecedor = pfor;               
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Builds one boleto row from a dup element, seeded with the invoice key and emission date.
        /// </summary>
        private void GravarCobrancaDuplicata(string ParseCobrDup)
        {
            try
            {
                numParcela++;
                XElement xml = XElement.Parse(ParseCobrDup);             
                NfEntradaBoletoItens nfbd = new NfEntradaBoletoItens()
                {
                    ChaveNfe = chaveNfe,
                    DataEmissao = dataEmissao
                };
                foreach (var item in xml.Elements())
                {
                    if (this.dicFieldsBoleto.ContainsKey(item.Name.LocalName))
                    {
                        PropertyInfo prop = typeof(NfEntradaBoletoItens).GetProperty(this.dicFieldsBoleto[item.Name.LocalName]);
                        prop.SetValue(nfbd, GetTypeValueXml(prop.PropertyType, item.Value));
                        // NumParcela is set only when at least one child tag maps, so a dup with
                        // no mapped tags keeps the default.
                        nfbd.NumParcela = numParcela;
                    }

                }
                lstBoleto.Add(nfbd);
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Starts from the key and modFrete, then maps transporta children followed by vol children
        /// into the same record; with several vol elements, later ones overwrite earlier values for
        /// the same tags.
        /// </summary>
        private void GravarDadosTransportes(IEnumerable<XElement> lstTransp, IEnumerable<XElement> lstVol, IEnumerable<XElement> lstVeic)
        {
            try
            {
                string placa = string.Empty;
                string uf = string.Empty;
                if (lstVeic.Elements().Where(cri => cri.Name == "placa").Count() > 0)
                {
                    placa = lstVeic.Elements().Where(cri => cri.Name == "placa").FirstOrDefault().Value;
                }
                else
                {
                    placa = string.Empty;
                }
                if (lstVeic.Elements().Where(cri => cri.Name == "UF").Count() > 0)
                {
                    uf = lstVeic.Elements().Where(cri => cri.Name == "UF").FirstOrDefault().Value;
                }
                else
                {
                    uf = string.Empty;
                }

                NFEntradaTransporte transp = new NFEntradaTransporte
                {
                    ChaveNFE = chaveNfe,
                    ModFrete = modFrete
                };

                foreach (var item in lstTransp.Elements())
                {
                    if (this.dicFieldsTransporte.ContainsKey(item.Name.LocalName))
                    {
                        PropertyInfo prop2 = typeof(NFEntradaTransporte).GetProperty(this.dicFieldsTransporte[item.Name.LocalName]);
                        prop2.SetValue(transp, GetTypeValueXml(prop2.PropertyType, item.Value));
                    }
                }
                foreach (var item in lstVol.Elements())
                {
                    if (this.dicFieldsTransporte.ContainsKey(item.Name.LocalName))
                    {
                        PropertyInfo prop2 = typeof(NFEntradaTransporte).GetProperty(this.dicFieldsTransporte[item.Name.LocalName]);
                        prop2.SetValue(transp, GetTypeValueXml(prop2.PropertyType, item.Value));
                    }
                }
                transporte = transp;
            }
            catch (XmlException xEx)
            {
                string resultado = xEx.Message;
            }
        }

        /// <summary>
        /// Converts the raw text to the property's exact type. For the numeric types the dot
        /// becomes a comma before the extension conversion, so "3.5" reaches ToDecimal as "3,5".
        /// Any other type, string included, receives the text unchanged.
        /// </summary>
        private object GetTypeValueXml(Type type,string value)
        {
            if (type == typeof(DateTime)) return value.ToDateTime(); else
            if (type == typeof(float)) return value.Replace(".", ",").ToFloat(); else
            if (type == typeof(decimal)) return value.Replace(".", ",").ToDecimal(); else
            if (type == typeof(short)) return value.Replace(".", ",").ToInt16(); else
            if (type == typeof(int)) return value.Replace(".", ",").ToInt32(); else
            if (type == typeof(long)) return value.Replace(".", ",").ToInt64(); else
            return value;           
        }

        /// <summary>
        /// Builds a tag-to-property map from the object's column metadata, keeping only columns
        /// with a non-empty CAMPO_NFE.
        /// </summary>
        private Dictionary<string, string> FieldsClass<T>(T obj)
        {
            Dictionary<string, string> dictionaryFields = new Dictionary<string, string>();
            List<Coluna> listDic = obj.GetFields();
            foreach (var item in listDic.Where(l => l.CAMPO_NFE.Length > 0).ToList())
            {
                dictionaryFields.Add(item.CAMPO_NFE, item.NOME);
            }
            return dictionaryFields;
        }

        /// <summary>
        /// Reads the 16 GUID bytes as a big-endian base-256 number: the first byte is multiplied by
        /// 256^15 and the last by 256^0, giving a non-negative value below 256^16.
        /// </summary>
        public BigInteger RandomizarLong(Guid guid)
        {
            byte[] guidArray = guid.ToByteArray();

            int i = guidArray.Count();
            return guidArray.Aggregate(new BigInteger(), (current, b) => current + (b * BigInteger.Pow(256, --i)));
        }

        /// <summary>
        /// Returns a value from min up to, but not including, max, using a fresh Random on each
        /// call.
        /// </summary>
        public int RandomNumber(int min, int max)
        {
            Random random = new Random();
            return random.Next(min, max);
        }

        /// <summary>
        /// True when ProdCodBarra.ListProdCodBarra returns at least one entry for the given code.
        /// </summary>
        private bool VerificaCodBarra(string codProduto)
        {
            return ProdCodBarra.ListProdCodBarra(codProduto).Count > 0;
        }
    }
}
