/*
 * Builds an electronic invoice XML tree with LINQ to XML from a header, the issuing company, the
 * customer, the item list and the lot list. It writes the tree to the ENT folder under the
 * configured invoice directory, then hands the file to AcbrMonitorNFE to sign, validate and send,
 * stopping at the first step that fails. CreateXml drives the other methods. It first copies the
 * issuer's city code into the header and computes the access key, because the key, the infNFe Id,
 * the ide block and the file name all read those header fields. Each item becomes one element
 * whose tax group is chosen by its CST, with lot entries attached by product code.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using DalviZa.Util;

namespace EvveTia.Classes.PortalNFE
{
    public class PortalCreateXml
    {

        public static bool CreateXml(NFBaseCab NfeCab, EmpresaNf fornecedor, Pessoa cliente,
           List<NFSaidaItens> lstNfeItens, List<NFBaseItensLote> lstLotesProduto)
        {
            var doc = new XDocument();
            // Never assigned, so both version attributes fall back to "2.0".
            string NfeVersao = null;

            XNamespace ns = XNamespace.Get(@"http://www.portalSpedFiscal.inf.br/nfe");
            var portalNFE = new XElement(ns + "nfeProc",
                new XAttribute("Versao", NfeVersao ?? "2.0"),
                new XAttribute("xmlns", "http://www.portalSpedFiscal.inf.br/nfe"));
            // This must run before MontaChave and CriarNoInfNFeNoId, which both convert
            // CodMunicipio back to an int to look up the state code.
            NfeCab.CodMunicipio = fornecedor.CodCidade.ToString();
            //monta a chave para o  codigo de barra
            NfeCab.ChaveNFE = MontaChave(NfeCab, fornecedor);

            var Nfe = new XElement(ns + "NFe", new XAttribute("xmlns", "http://www.portalSpedFiscal.inf.br/nfe"));
            portalNFE.Add(Nfe);

            // CriarNoProtNFe returns null, and XElement.Add ignores null content, so no element is
            // added here.
            portalNFE.Add(CriarNoProtNFe(ns, NfeCab));


            // The Id is "NFe" followed by the key computed above. The same key also names the
            // saved file.
            var infNfe = new XElement(ns + "infNFe",
                new XAttribute("versao", NfeVersao ?? "2.0"),
                new XAttribute("Id", "NFe" + NfeCab.ChaveNFE)
            );

            Nfe.Add(infNfe);

            // Children are appended in this order and saved in insertion order: ide, emit, dest,
            // one element per item, total, then infAdic.
            infNfe.Add(CriarNoInfNFeNoId(ns, NfeCab));
            infNfe.Add(CriarNoInfNFeNoEmit(ns, fornecedor));
            infNfe.Add(CriarNoInfNFeNoDest(ns, cliente));


            // A null item list only skips the items. When there is at least one item,
            // lstLotesProduto must be non-null, because the item builder calls Count on it.
            if (lstNfeItens != null)
                foreach (var nfeIten in lstNfeItens)
                {
                    infNfe.Add(CriarNoInfNFeNoSoldaren(ns, nfeIten, lstLotesProduto));
                }

            infNfe.Add(CriarNoInfNFeTotaisNfe(ns, NfeCab));

            if (NfeCab != null)
                infNfe.Add(CriarNoInfNFeNoinfAdic(ns, NfeCab));

            // The ENT subfolder is created on first use so that Save does not fail on a missing
            // directory.
            if (!Directory.Exists(ConfiguracaoGeral.W_DIRETORIONFE + @"\ENT"))
            {
                Directory.CreateDirectory(ConfiguracaoGeral.W_DIRETORIONFE + @"\ENT");
            }

            // The file name is the access key, so rebuilding the same invoice replaces its earlier
            // file.
            var Arquivo = ConfiguracaoGeral.W_DIRETORIONFE + @"\ENT\" + NfeCab.ChaveNFE + ".xml";
            if (File.Exists(Arquivo))
                File.Delete(Arquivo);

            doc.Add(portalNFE);
            doc.Save(Arquivo);
            
            // The same saved path is passed to all three monitor steps in order. A failed step has
            // already shown its reply text, so this method just returns false. The send result
            // becomes the overall result.
            var validar = AcbrMonitorNFE.AssinaXml(Arquivo);
            if (!validar) return false;

            validar = AcbrMonitorNFE.ValidaXml(Arquivo);
            if (!validar) return false;

            validar = AcbrMonitorNFE.EnviaXml(Arquivo);
            return validar;
        }

        private static XElement CriarNoProtNFe(XNamespace ns, NFBaseCab nfeCab)
        {
            return null;
        }

        /// <summary>
        /// Joins the key fields in a fixed order: state code, issue date as "yyMM", CNPJ padded to
        /// 14 digits, "55", series padded to 3, number padded to 9, "1", and NumLanc padded to 8.
        /// The result then goes through the ChaveNfe() extension. For example, series "1" becomes
        /// "001" and number "123" becomes "000000123". PadLeft never truncates, so a longer value
        /// makes the key longer.
        /// </summary>
        private static string MontaChave(NFBaseCab nfeCab, EmpresaNf Emitente)
        {
            var Chave = new System.Text.StringBuilder();
            Chave.Append(Geral.Cidades.Buscar(Convert.ToInt32(nfeCab.CodMunicipio)).CodUf);
            Chave.Append(nfeCab.DataEmissao.ToString("yyMM"));
            Chave.Append(Emitente.Cnpj.PadLeft(14, '0'));
            // Matches the mod value 55 written in the ide block. The "1" below matches tpEmis
            // there.
            Chave.Append("55");
            Chave.Append(nfeCab.SerieNF.PadLeft(3, '0'));
            Chave.Append(nfeCab.NumNF.PadLeft(9, '0'));
            Chave.Append("1");
            // Padded the same way as cNF in the ide block, so both carry the same eight digits.
            // For example, NumLanc 42 gives "00000042".
            Chave.Append(nfeCab.NumLanc.ToString().PadLeft(8, '0'));
            return Chave.ToString().ChaveNfe();
        }

        /// <summary>
        /// The state code comes from a city lookup on CodMunicipio. Both dates are written as
        /// "yyyy-MM-dd" from DataEmissao, so the exit date always equals the issue date. indPag,
        /// mod, tpImp, tpEmis, tpAmb, finNFe, procEmi and verProc are fixed values, not taken from
        /// the header.
        /// </summary>
        private static XElement CriarNoInfNFeNoId(XNamespace ns, NFBaseCab nfeCab)
        {

            var ide = new XElement(ns + "ide",
                new XElement(ns + "cUF", Geral.Cidades.Buscar(Convert.ToInt32(nfeCab.CodMunicipio)).CodUf),
                new XElement(ns + "cNF", nfeCab.NumLanc.ToString().PadLeft(8, '0')),
                new XElement(ns + "natOp", nfeCab.NatOperacao),
                new XElement(ns + "indPag", 0),
                new XElement(ns + "mod", 55),
                new XElement(ns + "serie", nfeCab.SerieNF),
                new XElement(ns + "nNF", nfeCab.NumNF),
                new XElement(ns + "dEmi", nfeCab.DataEmissao.ToString("yyyy-MM-dd")),
                new XElement(ns + "dSaiEnt", nfeCab.DataEmissao.ToString("yyyy-MM-dd")),
                new XElement(ns + "tpNF", nfeCab.TipoNF),
                new XElement(ns + "cMunFG", nfeCab.CodMunicipio),
                new XElement(ns + "tpImp", 1),
                new XElement(ns + "tpEmis", 1),
                new XElement(ns + "cDV", nfeCab.DvChave),
                new XElement(ns + "tpAmb", 1),
                new XElement(ns + "finNFe", 1),
                new XElement(ns + "procEmi", 0),
                new XElement(ns + "verProc", "1.0.0.0")
            );
            return ide;
        }
        /// <summary>
        /// The city name is looked up with Cidades.Buscar, while the UF is taken from the company
        /// record. Country code and name are fixed strings. The order of the child elements is kept
        /// as written.
        /// </summary>
        private static XElement CriarNoInfNFeNoEmit(XNamespace ns, EmpresaNf fornecedor)
        {
            var emit = new XElement(ns + "emit",
                // Ordem de Sequencia
                new XElement(ns + "CNPJ", fornecedor.Cnpj),
                new XElement(ns + "xNome", fornecedor.RazaoSocial),
                new XElement(ns + "enderEmit",
                    new XElement(ns + "xLgr", fornecedor.Endereco),
                    new XElement(ns + "nro", fornecedor.NumCasa),
                    new XElement(ns + "xBairro", fornecedor.Bairro),
                    new XElement(ns + "cMun", fornecedor.CodCidade),
                    new XElement(ns + "xMun", Geral.Cidades.Buscar(fornecedor.CodCidade).Nome),
                    new XElement(ns + "UF", fornecedor.UF),
                    new XElement(ns + "CEP", fornecedor.CEP),
                    new XElement(ns + "cPais", "1058"),
                    new XElement(ns + "xPais", "BRASIL"),
                    new XElement(ns + "fone", fornecedor.Telefone)),
                new XElement(ns + "IE", fornecedor.InscEst),
                new XElement(ns + "CRT", fornecedor.RegimeTrib)
            );

            return emit;
        }
        /// <summary>
        /// Tipo 1 names the document element CNPJ, any other value names it CPF, and both take
        /// their value from cliente.Cpf. IE is written only when Tipo is 1 and IE is not empty;
        /// otherwise the null content is dropped. The email element is always written, empty when
        /// Email is null.
        /// </summary>
        private static XElement CriarNoInfNFeNoDest(XNamespace ns, Pessoa cliente)
        {
            var dest = new XElement(ns + "dest",
                new XElement(cliente.Tipo == 1 ? ns + "CNPJ" : ns + "CPF", cliente.Cpf),
                new XElement(ns + "xNome", cliente.Nome),
                new XElement(ns + "enderDest",
                    new XElement(ns + "xLgr", cliente.Endereco),
                    new XElement(ns + "nro", cliente.NumCasa),
                    new XElement(ns + "xBairro", cliente.Bairro),
                    new XElement(ns + "cMun", cliente.CodCidade),
                    new XElement(ns + "xMun", Geral.Cidades.Buscar(cliente.CodCidade).Nome),
                    new XElement(ns + "UF", cliente.UF),
                    new XElement(ns + "CEP", cliente.CEP),
                    new XElement(ns + "cPais", "1058"),
                    new XElement(ns + "xPais", "BRASIL"),
                    new XElement(ns + "fone", cliente.TelFixo)),
                cliente.Tipo == 1 ? !string.IsNullOrEmpty(cliente.IE) ? new XElement(ns + "IE", cliente.IE) : null : null,
                new XElement(ns + "email", cliente.Email)
            );

            return dest;
        }

        /// <summary>
        /// The prod element repeats the commercial unit, quantity and price as the taxable ones.
        /// vProd is ValorUnitario times Quantidade, not times QtdComer; for example, 2.5 × 4 gives
        /// 10.
        /// </summary>
        private static XElement CriarNoInfNFeNoSoldaren(XNamespace ns, NFBaseItens nfeIten, List<NFBaseItensLote> lstLotesProduto)
        {
            var itemx = new XElement(ns + "soldaren",
                new XAttribute("nItem", nfeIten.SeqItem));

            var prod = new XElement(ns + "prod",
                    new XElement(ns + "cProd", nfeIten.CodProduto),
                    new XElement(ns + "cEAN", nfeIten.CodBarra),
                    new XElement(ns + "xProd", nfeIten.DescricaoProduto),
                    new XElement(ns + "NCM", nfeIten.CodNCM),
                    new XElement(ns + "CFOP", nfeIten.CFOP),
                    new XElement(ns + "uCom", nfeIten.UniComer),
                    new XElement(ns + "qCom", nfeIten.QtdComer),
                    new XElement(ns + "vUnCom", nfeIten.ValorUnitario),
                    new XElement(ns + "vProd", nfeIten.ValorUnitario * nfeIten.Quantidade),
                    new XElement(ns + "cEANTrib", nfeIten.CodBarra),
                    new XElement(ns + "uTrib", nfeIten.UniComer),
                    new XElement(ns + "qTrib", nfeIten.QtdComer),
                    new XElement(ns + "vUnTrib", nfeIten.ValorUnitario),
                    new XElement(ns + "vOutro", nfeIten.ValorOutro),
                    new XElement(ns + "vDesc", nfeIten.ValorDesconto),
                    new XElement(ns + "indTot", 1));

            // Medicamentos
            int iquantMedicamento = lstLotesProduto.Count(l => l.CodProduto == nfeIten.CodProduto);
            // Lots are matched only by product code. Two items with the same product each receive
            // every lot of that product, added as med elements after indTot inside prod.
            if (iquantMedicamento > 0)
            {
                var medicamento = lstLotesProduto.Where(l => l.CodProduto == nfeIten.CodProduto).ToList();
                foreach (var med in medicamento)
                {
                    var med1 = new XElement(ns + "med",
                        new XElement(ns + "nLote", med.NumLote),
                        new XElement(ns + "qLote", med.QuantLote),
                        new XElement(ns + "dFab", med.DataFabr),
                        new XElement(ns + "dVal", med.DataValidade),
                        new XElement(ns + "vPMC", med.PrecoMaximo));

                    prod.Add(med1);
                }
            }

            var imposto = new XElement(ns + "imposto");

            XElement icms;
            // The child element name is "ICMS" plus the CST text; CST "0" is written as ICMS00
            // with CST 00.
            if ((nfeIten.CST == "00") || (nfeIten.CST == "0"))
            {
                icms = new XElement(ns + "ICMS",
                    new XElement(ns + "ICMS00",
                        new XElement(ns + "orig", nfeIten.Origem),
                        new XElement(ns + "CST", "00"),
                        new XElement(ns + "modBC", nfeIten.ModBCIcms),
                        new XElement(ns + "vBC", nfeIten.ValorBCIcms),
                        new XElement(ns + "pICMS", nfeIten.AliquotaIcms),
                        new XElement(ns + "vICMS", nfeIten.ValorIcms)
                        ));
            }
            else if (nfeIten.CST == "10")
            {
                icms = new XElement(ns + "ICMS",
                    new XElement(ns + "ICMS" + nfeIten.CST,
                        new XElement(ns + "orig", nfeIten.Origem),
                        new XElement(ns + "CST", nfeIten.CST),
                        new XElement(ns + "modBC", nfeIten.ModBCIcms),
                        new XElement(ns + "vBC", nfeIten.ValorBCIcms),
                        new XElement(ns + "pICMS", nfeIten.AliquotaIcms),
                        new XElement(ns + "vICMS", nfeIten.ValorIcms),
                        new XElement(ns + "modBCST", nfeIten.ModBCST),
                        new XElement(ns + "vBCST", nfeIten.ValorBCSubstTrib),
                        new XElement(ns + "pICMSST", nfeIten.AliquotaIcmsSubstTrib),
                        new XElement(ns + "vICMSST", nfeIten.ValorIcmsSubstTrib)
                        ));
            }
            else if (nfeIten.CST == "20")
            {
                icms = new XElement(ns + "ICMS",
                    new XElement(ns + "ICMS" + nfeIten.CST,
                        new XElement(ns + "orig", nfeIten.Origem),
                        new XElement(ns + "CST", nfeIten.CST),
                        new XElement(ns + "modBC", nfeIten.ModBCIcms),
                        new XElement(ns + "pRedBC", nfeIten.PercRedBCIcms),
                        new XElement(ns + "vBC", nfeIten.ValorBCIcms),
                        new XElement(ns + "pICMS", nfeIten.AliquotaIcms),
                        new XElement(ns + "vICMS", nfeIten.ValorIcms)
                        ));
            }
            else if (nfeIten.CST == "70")
            {
                icms = new XElement(ns + "ICMS",
                    new XElement(ns + "ICMS" + nfeIten.CST,
                        new XElement(ns + "orig", nfeIten.Origem),
                        new XElement(ns + "CST", nfeIten.CST),
                        new XElement(ns + "modBC", nfeIten.ModBCIcms),
                        new XElement(ns + "pRedBC", nfeIten.PercRedBCIcms),
                        new XElement(ns + "vBC", nfeIten.ValorBCIcms),
                        new XElement(ns + "pICMS", nfeIten.AliquotaIcms),
                        new XElement(ns + "vICMS", nfeIten.ValorIcms),
                        new XElement(ns + "modBCST", nfeIten.ModBCST),
                        new XElement(ns + "vBCST", nfeIten.ValorBCSubstTrib),
                        new XElement(ns + "pICMSST", nfeIten.AliquotaIcmsSubstTrib),
                        new XElement(ns + "vICMSST", nfeIten.ValorIcmsSubstTrib)
                        ));
            }

            else
            {
                // Any other CST writes just orig and CST under "ICMS" plus the CST text. For
                // example, CST "40" gives ICMS40, and a null CST gives an inner element named
                // plain ICMS.
                icms = new XElement(ns + "ICMS",
                    new XElement(ns + "ICMS" + nfeIten.CST,
                        new XElement(ns + "orig", nfeIten.Origem),
                        new XElement(ns + "CST", nfeIten.CST)
                        ));
            }

            imposto.Add(icms);

            // Se valor do IPI for maior que zero inclui ipi.
            if (nfeIten.IpiValor > 0)
            {
                var xIPI = new XElement(ns + "IPI",
                new XElement(ns + "IPITrib",
                    new XElement(ns + "CST", nfeIten.IpiCST),
                    new XElement(ns + "vBC", nfeIten.IpiBaseCalculo),
                    new XElement(ns + "pIPI", nfeIten.IpiAliquota),
                    new XElement(ns + "vIPI", nfeIten.IpiValor)
            )
            );
                imposto.Add(xIPI);

            }

            // PIS
            var pis = new XElement(ns + "PIS",
                new XElement(ns + "PISAliq",
                    new XElement(ns + "CST", "01"),
                    new XElement(ns + "vBC", "0.00"),
                    new XElement(ns + "pPIS", "0.00"),
                    new XElement(ns + "vPIS", "0.00")
            )
            );
            // COFINS
            var cofins = new XElement(ns + "COFINS",
                new XElement(ns + "COFINSAliq",
                    new XElement(ns + "CST", "01"),
                    new XElement(ns + "vBC", "0.00"),
                    new XElement(ns + "pCOFINS", "0.00"),
                    new XElement(ns + "vCOFINS", "0.00")
            )
            );

            imposto.Add(pis);
            imposto.Add(cofins);

            // prod is added before imposto, so the item element lists them in that order.
            itemx.Add(prod);
            itemx.Add(imposto);
            return itemx;
        }

        /// <summary>
        /// Every total comes from the header as stored, and vII is fixed at 0. Nothing here adds up
        /// the items.
        /// </summary>
        private static XElement CriarNoInfNFeTotaisNfe(XNamespace ns, NFBaseCab nfeCab)
        {
            var total = new XElement(ns + "total",
            new XElement(ns + "ICMSTot",
                new XElement(ns + "vBC", nfeCab.ValorBCIcms),
                new XElement(ns + "vICMS", nfeCab.ValorIcms),
                new XElement(ns + "vBCST", nfeCab.ValorBCSubstTrib),
                new XElement(ns + "vST", nfeCab.ValorIcmsSubstTrib),
                new XElement(ns + "vProd", nfeCab.ValorProd),
                new XElement(ns + "vFrete", nfeCab.ValorFrete),
                new XElement(ns + "vSeg", nfeCab.ValorSeguro),
                new XElement(ns + "vDesc", nfeCab.ValorDesconto),
                new XElement(ns + "vII", 0),
                new XElement(ns + "vIPI", nfeCab.ValorIpi),
                new XElement(ns + "vPIS", nfeCab.ValorPis),
                new XElement(ns + "vCOFINS", nfeCab.ValorCofins),
                new XElement(ns + "vOutro", nfeCab.ValorOutro),
                new XElement(ns + "vNF", nfeCab.TotalNF)

            )
        );

            return total;
        }

        /// <summary>
        /// When InfAdicionais is null, infCpl is still written, as an empty element.
        /// </summary>
        private static XElement CriarNoInfNFeNoinfAdic(XNamespace ns, NFBaseCab nfecab)
        {
            var infAdic = new XElement(ns + "infAdic",
               new XElement(ns + "infCpl", nfecab.InfAdicionais)

           );

            return infAdic;
        }

    }
}
