/*
 * Builds an NF-e document object from the application's invoice header, items, parties, transport
 * and payment data, and returns it. GerarNFe first resets the shared static _nfe and picks which
 * party is emitter and which is recipient, based on whether the header is an NFSaidaCab. It then
 * calls the Montar methods in a fixed order: identification, emitter, recipient, then each item's
 * product, lots, ICMS, PIS, COFINS and IPI, then totals, transport, payment and additional
 * information. Every Montar method writes into _nfe, and the later ones read tags the earlier ones
 * set, so that order must be kept. Along the way the code also changes some fields on the header
 * and item objects passed in.
 */
using EvveTia.Classes.Config;
using DalviZa.Util;
using NFeLib.NFE.BaseNF.Informacoes;
using NFeLib.NFE.BaseNF.Informacoes.Destinatario;
using NFeLib.NFE.BaseNF.Informacoes.Detalhes;
using NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao;
using NFeLib.NFE.BaseNF.Informacoes.Emitente;
using NFeLib.NFE.BaseNF.Informacoes.Identificacao;
using NFeLib.NFE.BaseNF.Informacoes.Observacoes;
using NFeLib.NFE.BaseNF.Informacoes.PagCobranca;

using System;
using System.Collections.Generic;
using System.Linq;


namespace EvveTia.Classes.Notas.NFE
{
    public class NFeXml
    {
        /// <summary>
        /// The document being built, shared by every Montar method. GerarNFe replaces it at the
        /// start of each call and returns this same instance at the end. Because the field is
        /// static, every call uses the same reference.
        /// </summary>
        private static NFeLib.NFE.BaseNF.NFe _nfe = new NFeLib.NFE.BaseNF.NFe();
        /// <summary>
        /// Running sum of per-item ICMS recomputed at the interstate rate in
        /// MontarTagSoldarenImpostoIcms. GerarNFe resets it before the item loop, and
        /// MontarTagIcmsTot writes it into ICMSTot.vICMS when the interstate end-consumer condition
        /// holds. It is a float, so the sum builds in single precision before it is formatted to
        /// two decimals.
        /// </summary>
        private static float vIcmsDest;

        /// <summary>
        /// Unpacks an NFeBase and passes null for horaEmissao and "55" for the model. The header's
        /// emission date and time are therefore overwritten with the server time.
        /// </summary>
        public static NFeLib.NFE.BaseNF.NFe GerarNFe(EvveTia.NFe.NFeBase baseNFe)
        {
            return GerarNFe(baseNFe.ConfigNFe, baseNFe.Emitente, baseNFe.Destinatario, baseNFe.NFeCab, baseNFe.NFeItens, baseNFe.NfeFinalidade, baseNFe.NfRef, baseNFe.NFeTransporte, baseNFe.Transportadora, null, "55", baseNFe.Pagamento);
        }

        /// <summary>
        /// horaEmissao matters only as null or non-null. modNF "55" or "65" switches many tags. For
        /// nfeFinalidade "3" or "4", a non-null pagamento with at least one entry is required.
        /// lstNFItens must be non-null, and nfCab.InfAdicionais must be non-null for the trimming
        /// near the end.
        /// </summary>
        public static NFeLib.NFE.BaseNF.NFe GerarNFe(NFeConfig configNFe, EvveTia.Classes.Geral.EmpresaNf pessoaEmitente, EvveTia.Classes.Geral.Pessoa pessoaDestinatario, NFBaseCab nfCab, IEnumerable<NFBaseItens> lstNFItens, string nfeFinalidade, List<NFeLib.NFE.BaseNF.Informacoes.Identificacao.NFref> LstNfRef, NFeTransporte transporte, EvveTia.Classes.Geral.Pessoa transportadora, string horaEmissao = null, string modNF = "55", NFeLib.NFE.BaseNF.Informacoes.PagCobranca.pag pagamento = null)
        {
            try
            {
                // A new instance per call, so tags from a previous build do not carry over into
                // this one.
                _nfe = new NFeLib.NFE.BaseNF.NFe();
                var dataHoraServidor = EvveTia.Classes.Config.Parametrizacao.DataFormatoUTCServidor();

                // When no emission time is given, the header gets the server date with its time
                // stripped by a dd/MM/yyyy round trip, plus the full server timestamp as HoraLanc.
                // HoraLanc later feeds dhEmi, dhSaiEnt and dhCont. A non-null horaEmissao is not
                // used otherwise, so the header keeps its own values.
                if ((horaEmissao == null))
                {
                    nfCab.DataEmissao = Classes.Config.Extension.ToDateTime(Convert.ToDateTime(dataHoraServidor).ToString("dd/MM/yyyy"));
                    nfCab.HoraLanc = dataHoraServidor;
                }

                EvveTia.Classes.Geral.Pessoa emitente;
                EvveTia.Classes.Geral.Pessoa destinatario;
                // For an outgoing-invoice header the company is the emitter. For any other header
                // type the roles swap: the other party emits and the company receives. Many later
                // tags also branch on NFSaidaCab.
                if (nfCab is NFSaidaCab)
                {
                    emitente = EvveTia.Classes.Geral.Pessoa.ConvertEmpresaToPessoa(pessoaEmitente);
                    destinatario = pessoaDestinatario;
                }
                else
                {
                    emitente = pessoaDestinatario;
                    destinatario = EvveTia.Classes.Geral.Pessoa.ConvertEmpresaToPessoa(pessoaEmitente);
                }

                // ide, emit and dest must exist before the item loop. The ICMS step reads
                // ide.idDest, ide.indFinal, ide.finNFe, dest.indIEDest, dest.enderDest.UF and
                // emit.enderEmit.UF, and the IPI step reads ide.tpNF.
                MontarTagIde(configNFe, nfCab, emitente, destinatario, LstNfRef, modNF, nfeFinalidade);
                MontarTagEmitente(emitente, nfCab);
                MontarTagDestinatario(destinatario, configNFe, nfCab, modNF);
                // Reset here because the static sum would otherwise carry totals over from the
                // previous call.
                vIcmsDest = 0f;
                // Items are processed in SeqItem order, so soldaren entries and nItem follow the
                // sequence regardless of input order.
                foreach (var item in lstNFItens.OrderBy(l => l.SeqItem).ToList())
                {
                    // Each of the three nullable values becomes the source value rounded to two
                    // decimals through an F2 string when that value is positive, and null
                    // otherwise, so the optional tag is left out. For example, PercRedBCIcms
                    // 33.333 gives 33.33, and 0 gives null. The default and 0 assignments before
                    // each if are overwritten.
                    decimal? percRedBCIcmsSimples = default(decimal);
                    percRedBCIcmsSimples = 0;
                    if ((item.PercRedBCIcms > 0))
                        percRedBCIcmsSimples = Convert.ToDecimal((item.PercRedBCIcms).ToString("F2"));
                    else
                        percRedBCIcmsSimples = default(decimal?);

                    // This writes back to the input item. The value feeds modBCST in ICMS10,
                    // ICMS70, ICMS90 and ICMSSN900.
                    if (string.IsNullOrEmpty(item.ModBCST))
                        item.ModBCST = "0";

                    decimal? vICMSSTSimples = default(decimal);
                    vICMSSTSimples = 0;
                    if ((item.ValorIcmsSubstTrib > 0))
                        vICMSSTSimples = Convert.ToDecimal((item.ValorIcmsSubstTrib).ToString("F2"));
                    else
                        vICMSSTSimples = default(decimal?);

                    decimal? vBCSTSimples = default(decimal);
                    vBCSTSimples = 0;
                    if ((item.ValorBCSubstTrib > 0))
                        vBCSTSimples = Convert.ToDecimal((item.ValorBCSubstTrib).ToString("F2"));
                    else
                        vBCSTSimples = default(decimal?);

                    // nItem is the item's SeqItem as text, so duplicate SeqItem values produce
                    // duplicate nItem values.
                    var itemSoldaren = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.soldaren
                    {
                        nItem = item.SeqItem.ToString(),

                        prod = MontarTagSoldarenProduto(nfCab, item)
                    };

                    // Item1 holds the medicine entries and Item2 the lot entries. Both are null
                    // unless the item is an outgoing item with qualifying lots.
                    var medsRast = MontarTagSoldarenProdutoMed(item);
                    itemSoldaren.prod.med = medsRast.Item1;
                    itemSoldaren.prod.rastro = medsRast.Item2;
                    

                    var impostoItem = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.imposto();

                    // ufDest is non-empty only when the recipient's UF is exactly "MG" or "SP".
                    // ICMS60 and ICMSSN500 output retained-ST fields only when it is non-empty.
                    var ufDest = string.Empty;
                    if (destinatario != null && destinatario.UF.IN(new[] { "MG", "SP" })) ufDest = destinatario.UF;

                    MontarTagSoldarenImpostoIcms(impostoItem, item, percRedBCIcmsSimples, vICMSSTSimples, vBCSTSimples, ufDest, emitente, destinatario);
                    MontarTagSoldarenImpostoPis(impostoItem, item);
                    MontarTagSoldarenImpostoCofins(impostoItem, item);

                    // A positive IPI value goes to imposto.IPI for every finalidade except "4".
                    // For "4" it goes to impostoDevol instead. An item with zero IPI gets neither.
                    if (((item.IpiValor) > 0 && nfeFinalidade != "4"))
                    {
                        MontarTagSoldarenImpostoIpi(impostoItem, item);
                    }

                    if (((item.IpiValor) > 0 && nfeFinalidade == "4"))
                    {
                        MontarTagSoldarenDevolucaoIpi(itemSoldaren, item);
                    }

                    // For finalidades "4" and "3" the first payment entry is zeroed. pagamento
                    // must be non-null with at least one soldarenPag here, or this throws. The same
                    // pagamento is assigned again after the loop.
                    if (nfeFinalidade == "4")
                    {
                        pagamento.soldarenPag.FirstOrDefault().vPag = 0;
                        _nfe.infNFe.pag = pagamento;
                    }

                    if (nfeFinalidade == "3")
                    {
                        pagamento.soldarenPag.FirstOrDefault().vPag = 0;
                        _nfe.infNFe.pag = pagamento;
                    }

                    // The item's approximate tax total, rounded to two decimals through an F2
                    // string.
                    impostoItem.vTotTrib = Convert.ToDecimal(item.ValorTotTributo.ToString("F2"));

                    itemSoldaren.imposto = impostoItem;

                    _nfe.infNFe.soldaren.Add(itemSoldaren);
                }

                // Runs after all items so the interstate totals can sum each soldaren's ICMSUFDest and
                // use the ICMS accumulated in vIcmsDest.
                MontarTagIcmsTot(nfCab);

                // Runs after the totals and reads only its own arguments and modNF.
                MontarTagTransp(transporte, transportadora, modNF);

                // Assigned here for every finalidade, which replaces the loop's assignment with
                // the same object. A null pagamento leaves pag null.
                _nfe.infNFe.pag = pagamento;

                // infAdic is built only when the cleaned, uppercased header text is non-empty.
                // infAdFisco uses that text only for finalidade "3" with a reference list;
                // otherwise it uses a fixed text. Left caps the two fields at 4990 and 1990
                // characters.
                if (nfCab.InfAdicionais.Trim().ToUpper().LimparTexto(false).Length > 0)
                {
                    var infAdFisco = (nfeFinalidade == "3" && LstNfRef != null) ? nfCab.InfAdicionais.Trim().ToUpper().LimparTexto(false) : "TRANSFERENCIA DE CREDITO DE ICMS CONF. ART.10 DA IN 715/2005 - GSF";

                    _nfe.infNFe.infAdic = new NFeLib.NFE.BaseNF.Informacoes.Observacoes.infAdic
                    {
                        infCpl = nfCab.InfAdicionais.Trim().ToUpper().LimparTexto(false).Left(4990),
                        infAdFisco = infAdFisco.Trim().ToUpper().LimparTexto(false).Left(1990)
                       
                    };
                }

                // Checks the company's own UF (pessoaEmitente), not the role-swapped emitter. The
                // technical-contact block is added only for the listed states.
                if (pessoaEmitente.UF.Trim().IN(new[] { "AL", "AM", "MT", "MS", "PE", "PR", "SC", "TO" }))
                {
                    var infRespTec = new infRespTec
                    {
                        // CNPJ da empresa responsável pelo componente 
                        CNPJ = "00000000000000",
                        xContato = "Exemplo Software SA",
                        email = "suporte@software.example",
                        fone = "6200000000"
                    };

                    _nfe.infNFe.infRespTec = infRespTec;
                }
                return _nfe;
            }
            catch (Exception ex)
            {
                // Callers get a plain Exception carrying the caught exception's message and its
                // inner exception. The caught exception's own type and stack trace are not
                // attached.
                throw new Exception(ex.Message, ex.InnerException);
            }
        }

        /// <summary>
        /// indFinal is "1" for model 65, or when the recipient's IE is "0", empty or "ISENTO".
        /// Otherwise it is "0". destinatario.IE and destinatario.UF are read here without a null
        /// check.
        /// </summary>
        private static void MontarTagIde(NFeConfig configNFe, NFBaseCab nfCab, EvveTia.Classes.Geral.Pessoa emitente, EvveTia.Classes.Geral.Pessoa destinatario, List<NFeLib.NFE.BaseNF.Informacoes.Identificacao.NFref> LstNfRef, string modNF, string nfeFinalidade)
        {
            _nfe.infNFe.versao = configNFe.NFeVersao;
            _nfe.infNFe.Id = "NFe" + nfCab.ChaveNFE;

            string indFinal;
            if (modNF == "65" || destinatario.IE == "0" || destinatario.IE == string.Empty || destinatario.IE == "ISENTO")
            {
                indFinal = "1";
            }
            else
            {
                indFinal = "0";
            }


            // For outgoing headers, cNF is NumLanc left-padded to 8 digits (1234 gives
            // "00001234"). Otherwise Right(9) takes the key's last nine characters and Left(8)
            // drops the final check digit, which becomes cDV. idDest compares UFs without regard
            // to case and is fixed at "1" for model 65. dhCont and xJust are filled only when the
            // configured TipoEmissao is not "1".
            var tagIde = new ide
            {
                cNF = (nfCab is NFSaidaCab) ? (nfCab.NumLanc.ToString().PadLeft(8, '0')) : nfCab.ChaveNFE.Right(9).Left(8),
                cUF = emitente.CodUf.ToString(),
                natOp = (nfCab is NFSaidaCab) ? nfCab.NatOperacao : "VENDA",
                mod = modNF,
                serie = nfCab.SerieNF,
                nNF = nfCab.NumNF,
                dhEmi = nfCab.HoraLanc,
                dhSaiEnt = (modNF == "55") ? nfCab.HoraLanc : null,
                tpNF = nfCab.TipoNF.ToString(),
                idDest = (modNF == "55") ? (emitente.UF.ToUpper() == destinatario.UF.ToUpper() ? "1" : "2") : "1",
                indFinal = indFinal,
                indPres = "1",
                cMunFG = emitente.CodCidade.ToString(),
                tpImp = (modNF == "55") ? configNFe.TipoImpDanfe : "4",
                tpEmis = (modNF == "55") ? "1" : nfCab.TipoEmissao,
                cDV = nfCab.ChaveNFE.Right(1),
                tpAmb = configNFe.TipoAmbiente,
                finNFe = nfeFinalidade,
                procEmi = "0",
                verProc = configNFe.VersaoProc,
                dhCont = (configNFe.TipoEmissao == "1") ? (null) : (nfCab.HoraLanc),
                xJust = (configNFe.TipoEmissao == "1") ? (null) : (modNF == "55") ? "SERVIDOR SEFAZ EM MANUTENCAO" : (nfCab.JustContigencia.ToUpper())
            };

            _nfe.infNFe.ide = tagIde;

            // NFref is set only for model 55 with a given list. The new empty list is replaced at
            // once by LstNfRef itself, so the document refers to the caller's list object.
            if (modNF == "55")
            {
                if (LstNfRef != null)
                {
                    _nfe.infNFe.ide.NFref = new List<NFeLib.NFE.BaseNF.Informacoes.Identificacao.NFref>();
                    _nfe.infNFe.ide.NFref = LstNfRef;
                }
                else
                {
                    _nfe.infNFe.ide.NFref = null;
                }

            }
            else
            {
                _nfe.infNFe.ide.NFref = null;
            }

        }

        /// <summary>
        /// xFant repeats the name, and CNPJ takes the Cpf field whatever its length. nro becomes
        /// "S/N" when NumCasa is "0" or blank after cleaning. The phone is kept, digits only, when
        /// TelFixo is longer than 8 characters. CRT comes from RegimeTrib for outgoing headers and
        /// is "3" otherwise. Left(60) runs before the trims and cleaning, so each address text ends
        /// at most 60 long.
        /// </summary>
        private static void MontarTagEmitente(EvveTia.Classes.Geral.Pessoa emitente, NFBaseCab nfCab)
        {
            var tagEmit = new emit
            {
                xNome = emitente.Nome.ToUpper().Trim().LimparTexto(false),
                xFant = emitente.Nome.ToUpper().Trim().LimparTexto(false),
                IE = emitente.IE,
                CNPJ = emitente.Cpf,
                enderEmit = new enderEmit
                {
                    xLgr = emitente.Endereco.ToUpper().Left(60).Replace(",", "").Trim().LimparTexto(false),
                    nro = (emitente.NumCasa == "0") || (emitente.NumCasa.Trim().ToUpper().LimparTexto(false) == string.Empty) ? "S/N" : emitente.NumCasa.Trim().ToUpper().LimparTexto(false),
                    xCpl = null,
                    xBairro = emitente.Bairro.ToUpper().Left(60).Replace(",", "").Trim().LimparTexto(false),
                    cMun = emitente.CodCidade.ToString().LimparTexto(false),
                    xMun = emitente.NomeCidade.ToUpper().Left(60).Trim().LimparTexto(false),
                    UF = emitente.UF.Trim().ToUpper().LimparTexto(false),
                    CEP = emitente.CEP,
                    cPais = "1058",
                    xPais = "BRASIL",
                    fone = emitente.TelFixo.Length > 8 ? emitente.TelFixo.LimparTexto(false).ValuesNumeric() : null
                },
                CRT = (nfCab is NFSaidaCab) ? emitente.RegimeTrib.ToString() : "3"
            };

            _nfe.infNFe.emit = tagEmit;
        }

        /// <summary>
        /// Model 55 with a recipient gets a full dest with address. Model 65 with a recipient gets
        /// a full dest only when TotalNF is at least 10000; otherwise it gets a CPF-only dest if
        /// the header CpfPessoa is non-empty, and no dest if not. Without a recipient, a CPF-only
        /// dest is made only for model 65 when CpfPessoa is longer than 9 characters. IEDest is
        /// null for "0", empty or "ISENTO", and otherwise keeps only the digits.
        /// </summary>
        private static void MontarTagDestinatario(EvveTia.Classes.Geral.Pessoa destinatario, NFeConfig configNFe, NFBaseCab nfCab, string modNF)
        {
            dest tagDest = null;
            string IEDest = null;

            if (destinatario != null)
            {
                if ((destinatario.IE == "0" || destinatario.IE == string.Empty) || destinatario.IE == "ISENTO")
                {
                    IEDest = null;
                }
                else
                {
                    IEDest = destinatario.IE.ValuesNumeric();
                }

                if (modNF == "55")
                {
                    tagDest = MontarTagDest(destinatario, configNFe, IEDest, modNF);

                    MontarTagEnderDest(tagDest, destinatario);
                }
                else
                {
                    if (nfCab.TotalNF >= 10000)
                    {
                        tagDest = MontarTagDest(destinatario, configNFe, IEDest, modNF);

                        MontarTagEnderDest(tagDest, destinatario);
                    }
                    else if(nfCab.CpfPessoa.Length > 0)
                    { 
                        tagDest = new dest
                        {
                            CPF = nfCab.CpfPessoa,
                            indIEDest = "9"
                        };
                    }
                    else
                    {
                        // The final assignment after the branches also sets dest to tagDest, which
                        // is still null on this path.
                        _nfe.infNFe.dest = null;
                    }
                }
            }
            else
            {
                if (nfCab.CpfPessoa.Length > 9 && modNF == "65")
                {
                    tagDest = new dest
                    {
                        CPF = nfCab.CpfPessoa,
                        indIEDest = "9"
                    };
                }

            }

            _nfe.infNFe.dest = tagDest;
        }

        /// <summary>
        /// indIEDest is "1" when an IE is present and "9" otherwise, the same for both models. The
        /// Cpf field goes to CPF when it is 11 characters and to CNPJ when it is 14; any other
        /// length fills neither. Outside TipoAmbiente "1", the name is replaced by a fixed
        /// homologation text.
        /// </summary>
        private static dest MontarTagDest(EvveTia.Classes.Geral.Pessoa destinatario, NFeConfig configNFe, string IEDest, string modNF)
        {
            string indIEDest = null;
            if (modNF == "55")
            {
                indIEDest = (IEDest != null) ? "1" : "9";
            }
            else
            {
                indIEDest = (IEDest != null) ? "1" : "9";
            }

            return new dest
            {
                CPF = (destinatario.Cpf.Length == 11) ? destinatario.Cpf : null,
                CNPJ = (destinatario.Cpf.Length == 14) ? destinatario.Cpf : null,
                xNome = (configNFe.TipoAmbiente == "1") ? destinatario.Nome.ToUpper().Trim().LimparTexto(false) : "NF-E EMITIDA EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL",
                IE = IEDest,
                indIEDest = indIEDest,
                email = null
            };
        }

        /// <summary>
        /// tagDest must be non-null. The CEP is left-padded with zeros to 8 characters, so "123456"
        /// becomes "00123456". nro becomes "S/N" when the cleaned number is "0" or the raw number
        /// is empty. The phone follows the same rule as the emitter's: longer than 8 characters,
        /// digits only.
        /// </summary>
        private static void MontarTagEnderDest(dest tagDest, EvveTia.Classes.Geral.Pessoa destinatario)
        {
            var tagEnderDest = new enderDest
            {
                xLgr = destinatario.Endereco.ToUpper().Left(60).Replace(",", "").Trim().LimparTexto(false),
                nro = (destinatario.NumCasa.Trim().ToUpper().LimparTexto(false) == "0") || (destinatario.NumCasa == string.Empty) ? "S/N" : destinatario.NumCasa.Trim().ToUpper().LimparTexto(false),
                xCpl = null,
                xBairro = destinatario.Bairro.ToUpper().Left(60).Replace(",", "").Trim().LimparTexto(false),
                cMun = destinatario.CodCidade.ToString().Left(60).Trim().LimparTexto(false),
                xMun = destinatario.NomeCidade.ToUpper().Left(60).Trim().LimparTexto(false),
                UF = destinatario.UF.ToUpper(),
                CEP = destinatario.CEP.PadLeft(8, '0'),
                cPais = "1058",
                xPais = "BRASIL",
                fone = destinatario.TelFixo.Length > 8 ? destinatario.TelFixo.LimparTexto(false).ValuesNumeric() : null
            };

            tagDest.enderDest = tagEnderDest;
        }

        /// <summary>
        /// For CodNatOper 14, the code and description are replaced by a configured code and a
        /// fixed description. That only shows for outgoing headers, because other headers use the
        /// supplier's code and description. The barcode is kept only when it is 8 or 13 characters,
        /// passes ValidadeCodeEan and does not start with "887"; otherwise both EAN fields get "SEM
        /// GTIN". Any CEST that is not exactly 7 characters, including null, is replaced by a fixed
        /// default. Quantities are rounded to 2 decimals and unit values to 10.
        /// </summary>
        private static prod MontarTagSoldarenProduto(NFBaseCab nfCab, NFBaseItens itemNF)
        {
            string codProduto = itemNF.CodProduto.ToString();
            string descProduto = itemNF.DescricaoProduto.Trim().ToUpper().LimparTexto(false);

            if (nfCab.CodNatOper == 14)
            {
                codProduto = DalviZa.Util.ConfiguracaoGeral.NFE_EXT_DEB_TRIB_COD_PROD;
                descProduto = "EXTINCAO DE DEBITOS TRIBUTARIOS";
            }

            string cean = string.Empty;
            if (!(itemNF.CodBarra.Length.IN(new[] { 8, 13 }) && itemNF.CodBarra.ValidadeCodeEan()) || itemNF.CodBarra.StartsWith("887"))
                cean = "SEM GTIN";

            var itemProd = new prod
            {
                cProd = (nfCab is NFSaidaCab) ? codProduto : itemNF.CodProdFornec,
                cEAN = cean.Length <= 0 ? itemNF.CodBarra : cean,
                cEANTrib = cean.Length <= 0 ? itemNF.CodBarra : cean,
                xProd = (nfCab is NFSaidaCab) ? descProduto : itemNF.DescrProdFornec.Trim().ToUpper().LimparTexto(false),
                NCM = itemNF.CodNCM,
                cBenef = itemNF.CodBenef,
                CFOP = itemNF.CFOP,
                uCom = "UN",
                qCom = itemNF.Quantidade.ToString("F2").ToDecimal(),
                vUnCom = itemNF.ValorUnitario.ToString("F10").ToDecimal(),
                vProd = itemNF.ValorProd.ToString("F2").ToDecimal(),
                CEST = itemNF.CEST?.Length != 7 ? "1300100" : itemNF.CEST ,
                uTrib = "UN",
                qTrib = itemNF.Quantidade.ToString("F2").ToDecimal(),
                vUnTrib = Convert.ToDecimal(itemNF.ValorUnitario.ToString("F10")),
                indTot = "1",
                vOutro = itemNF.ValorAcrescimo.ToString("F2").ToDecimal(),
                vDesc = itemNF.ValorDesconto.ToString("F2").ToDecimal(),
                vSeg = itemNF.ValorSeguro.ToString("F2").ToDecimal(),
                vFrete = itemNF.ValorFrete.ToString("F2").ToDecimal()
            };

            // vFrete is already set in the initializer. This assigns the same two-decimal value
            // again.
            if (itemNF.ValorFrete > 0)
            {
                itemProd.vFrete = Convert.ToDecimal(itemNF.ValorFrete.ToString("F2"));
            }

            return itemProd;
        }

        /// <summary>
        /// Runs only for NFSaidaItens with non-null ProdLotes, and keeps lots whose CodProdAnvisa
        /// is non-blank (it must be non-null). Each kept lot gives one rastro with yyyy-MM-dd
        /// dates. A single med is built from the first kept lot. For example, three lots with two
        /// coded ones give two rastro entries and one med taken from the first coded lot. Otherwise
        /// both results are null.
        /// </summary>
        private static Tuple<List<med>, List<rastro>> MontarTagSoldarenProdutoMed(NFBaseItens itemNF)
        {
            List<rastro> rastros = null;
            List<med> meds = null;

            var nfSaida = itemNF as NFSaidaItens;
            if (nfSaida!= null)
            { 
                if (nfSaida.ProdLotes != null)
                {
                    var lstLotesAvisa = nfSaida.ProdLotes.Where(x => x.CodProdAnvisa.Trim().Length > 0).ToList();
                    if (lstLotesAvisa.Count > 0)
                    {
                        meds = new List<med>();
                        rastros = new List<rastro>();
                        foreach (var dtLote in lstLotesAvisa)
                        {
                            rastros.Add(new rastro()
                            {
                                nLote = dtLote.NumLote,
                                qLote = dtLote.QuantLote.ToString("F2").ToDecimal(),
                                dFab = dtLote.DataFabr.ToString("yyyy-MM-dd"),
                                dVal = dtLote.DataValidade.ToString("yyyy-MM-dd"),
                                cAgreg = null
                            });
                        }

                        meds.Add(new med()
                        {
                            cProdANVISA = lstLotesAvisa[0].CodProdAnvisa,
                            vPMC = lstLotesAvisa[0].PrecoMaximo.ToString("F2").ToDecimal()
                        });

                    }
                }
            }

            var retorno = Tuple.Create(meds, rastros);

            return retorno;
        }

        /// <summary>
        /// The returned percentage and the returned IPI value both come from the item's IPI rate
        /// and value, rounded to two decimals.
        /// </summary>
        private static void MontarTagSoldarenDevolucaoIpi(soldaren itemSoldaren, NFBaseItens itemNF)
        {
            itemSoldaren.impostoDevol = new impostoDevol
            {
                pDevol = itemNF.IpiAliquota.ToString("F2").ToDecimal(),
                IPI = new IPIDevolvido
                {
                    vIPIDevol = itemNF.IpiValor.ToString("F2").ToDecimal()
                }
            };
        }

        /// <summary>
        /// Relies on ide, dest and emit already being set on _nfe. It may change the item's
        /// ModBCIcms, CST, AliquotaIcms and ValorIcms, and adds to vIcmsDest.
        /// </summary>
        private static void MontarTagSoldarenImpostoIcms(NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.imposto impostoItem, NFBaseItens itemNF, decimal? percRedBCIcmsSimples, decimal? vICMSSTSimples, decimal? vBCSTSimples, string uf = "", EvveTia.Classes.Geral.Pessoa emitente = null, EvveTia.Classes.Geral.Pessoa destinatario = null)
        {

            // Each FCP rate is rounded to two decimals and becomes null when not positive. Its
            // value and base are kept only when that rate is positive, because comparing a null
            // rate gives false.
            decimal? vAliquotaFCP = Convert.ToDecimal(itemNF.AliquotaFCP).ToString("F2").ToDecimal().RoundDecimal(2);
            vAliquotaFCP = vAliquotaFCP > 0 ? vAliquotaFCP : null;
            decimal? vFCP = Convert.ToDecimal(itemNF.ValorFCP).ToString("F2").ToDecimal().RoundDecimal(2);
            vFCP = vAliquotaFCP > 0 ? vFCP : null;
            decimal? vBCFCP = null;
            // The FCP base is worked back from value and rate: an FCP of 2.00 at 2% gives 2.00 /
            // 0.02 = 100.00. The check skips the division when the rate is zero. The FCP-ST base,
            // by contrast, is read from the item.
            if (itemNF.AliquotaFCP != 0)
            {
                vBCFCP = Convert.ToDecimal(itemNF.ValorFCP / (itemNF.AliquotaFCP / 100)).ToString("F2").ToDecimal();
            }

            vBCFCP = vAliquotaFCP > 0 ? vBCFCP : null;
            decimal? vAliquotaFCPST = Convert.ToDecimal(itemNF.AliquotaSubstTribFCP).ToString("F2").ToDecimal().RoundDecimal(2);
            vAliquotaFCPST = vAliquotaFCPST > 0 ? vAliquotaFCPST : null;
            decimal? vFCPST = Convert.ToDecimal(itemNF.ValorSubstTribFCP).ToString("F2").ToDecimal().RoundDecimal(2);
            vFCPST = vAliquotaFCPST > 0 ? vFCPST : null;
            decimal? vBCFCPST = Convert.ToDecimal(itemNF.ValorBCSubstTribFCP).ToString("F2").ToDecimal().RoundDecimal(2);
            vBCFCPST = vAliquotaFCPST > 0 ? vBCFCPST : null;

            // This is the same object as itemNF, so the default "3" is written back to the item.
            var nfeTributacao = itemNF;

            if (nfeTributacao.ModBCIcms is null)
                nfeTributacao.ModBCIcms = "3";

            // Turns "0" into "00" so it matches the "00" case. This also changes the item.
            if (itemNF.CST == "0")
                itemNF.CST = "00";

            // Interstate sale to a recipient whose indIEDest is not "1" or "2", with indFinal not
            // "0", outside finalidade "4". It needs dest and dest.enderDest to be non-null.
            // MontarTagIcmsTot repeats this condition to sum these tags.
            if (_nfe.infNFe.ide.idDest == "2" && !_nfe.infNFe.dest.indIEDest.IN(new[] { "1", "2" })
                && _nfe.infNFe.ide.indFinal != "0" && _nfe.infNFe.ide.finNFe != "4")
            {

                EvveTia.Classes.Geral.EstadoUf estado = EvveTia.Classes.Geral.EstadoUf.GetEstado(_nfe.infNFe.dest.enderDest.UF);
                impostoItem.ICMSUFDest = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMSUFDest();


                // vICMSUFDest = vBC × (pICMSUFDest/100 − pICMSInter/100) × pICMSInterPart/100.
                // With vBC 100.00, pICMSUFDest 18 and pICMSInter 12, that is 100 × 0.06 × 1 =
                // 6.00. With pFCPUFDest 2, vFCPUFDest = 100 × 0.02 = 2.00. The sender's share is
                // fixed at zero.
                impostoItem.ICMSUFDest.pFCPUFDest = estado.AliquotaFCP.RoundDecimal(4);
                impostoItem.ICMSUFDest.pICMSInter = Get_pICMSInter(_nfe.infNFe.emit.enderEmit.UF, _nfe.infNFe.dest.enderDest.UF);
                impostoItem.ICMSUFDest.pICMSInterPart = 100;
                impostoItem.ICMSUFDest.pICMSUFDest = estado.AliqIcmsInterEsta.RoundDecimal(4);
                impostoItem.ICMSUFDest.vBCUFDest = Convert.ToDecimal(itemNF.ValorBCIcms.ToString("F2"));
                impostoItem.ICMSUFDest.vBCFCPUFDest = Convert.ToDecimal(itemNF.ValorBCIcms.ToString("F2"));
                impostoItem.ICMSUFDest.vICMSUFRemet = 0.00m;
                impostoItem.ICMSUFDest.vICMSUFDest = (impostoItem.ICMSUFDest.vBCUFDest * (impostoItem.ICMSUFDest.pICMSUFDest / 100 - impostoItem.ICMSUFDest.pICMSInter / 100) * impostoItem.ICMSUFDest.pICMSInterPart / 100).RoundDecimal(2);
                impostoItem.ICMSUFDest.vFCPUFDest = (impostoItem.ICMSUFDest.vBCUFDest * (impostoItem.ICMSUFDest.pFCPUFDest / 100)).RoundDecimal(2);

                // The item's ICMS rate and value are overwritten with the interstate rate; a base
                // of 100 at 12% gives 12. That value is added to vIcmsDest, and the CST tags below
                // read the new rate and value. The FCP rate, FCP value and FCP-ST rate are then
                // nulled, so those tags leave them out.
                itemNF.AliquotaIcms = impostoItem.ICMSUFDest.pICMSInter.ToFloat();
                itemNF.ValorIcms = itemNF.ValorBCIcms * (impostoItem.ICMSUFDest.pICMSInter / 100).ToFloat();
                vIcmsDest = vIcmsDest + itemNF.ValorIcms;

                vFCP = null;
                vAliquotaFCP = null;
                vAliquotaFCPST = null;

            }


            // The same field carries both regular CST and Simples Nacional CSOSN codes. Any code
            // without its own case goes out as ICMS40.
            switch (itemNF.CST)
            {
                case "00":
                    impostoItem.ICMS.ICMS00 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMS00
                    {
                        CST = itemNF.CST,
                        modBC = itemNF.ModBCIcms,
                        orig = "0",
                        pICMS = itemNF.AliquotaIcms.ToString("F2").ToDecimal(),
                        vBC = itemNF.ValorBCIcms.ToString("F2").ToDecimal(),
                        vICMS = itemNF.ValorIcms.ToString("F2").ToDecimal(),
                        pFCP = vAliquotaFCP,
                        vFCP = vFCP
                    };


                    break;

                // When natOp contains "999", vBCFCP and vFCP are sent as 0 instead of the computed
                // values.
                case "10":

                    impostoItem.ICMS.ICMS10 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMS10
                    {
                        CST = itemNF.CST,
                        modBC = itemNF.ModBCIcms,
                        vBC = Convert.ToDecimal(itemNF.ValorBCIcms.ToString("F2")),
                        pICMS = Convert.ToDecimal(itemNF.AliquotaIcms.ToString("F2")),
                        vICMS = Convert.ToDecimal(itemNF.ValorIcms.ToString("F2")),
                        orig = "0",
                        modBCST = itemNF.ModBCST,
                        vBCFCP = _nfe.infNFe.ide.natOp.Contains("999") ? 0 : vBCFCP,
                        pFCP = vAliquotaFCP,
                        vFCP = _nfe.infNFe.ide.natOp.Contains("999") ? 0 : vFCP,
                        pMVAST = null,
                        pRedBCST = null,
                        vBCST = Convert.ToDecimal(itemNF.ValorBCSubstTrib.ToString("F2")),
                        pICMSST = Convert.ToDecimal(itemNF.AliquotaIcmsSubstTrib.ToString("F2")),
                        vICMSST = Convert.ToDecimal(itemNF.ValorIcmsSubstTrib.ToString("F2")),
                        pFCPST = vAliquotaFCPST,
                        vFCPST = vFCPST
                    };

                    break;

                case "20":

                    impostoItem.ICMS.ICMS20 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMS20
                    {
                        vBCFCP = vBCFCP,
                        CST = itemNF.CST,
                        modBC = itemNF.ModBCIcms,
                        orig = "0",
                        pICMS = Convert.ToDecimal(itemNF.AliquotaIcms.ToString("F2")),
                        pRedBC = Convert.ToDecimal(itemNF.PercRedBCIcms.ToString("F2")),
                        vBC = Convert.ToDecimal(itemNF.ValorBCIcms.ToString("F2")),
                        vICMS = Convert.ToDecimal(itemNF.ValorIcms.ToString("F2")),
                        pFCP = vAliquotaFCP,
                        vFCP = vFCP
                    };

                    break;
                // CST is fixed at "60". The retained-ST fields come from the item only when uf is
                // non-empty, meaning the recipient is MG or SP.
                case "60":

                    impostoItem.ICMS.ICMS60 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMS60
                    {

                        orig = "0",
                        CST = "60",
                        vBCSTRet = (uf.Length > 0) ? (decimal?)itemNF.vBCSTRet : null,
                        pST = (uf.Length > 0) ? (decimal?)itemNF.pST : null,
                        vICMSSubstituto = (uf.Length > 0) ? (decimal?)itemNF.vICMSSubstituto : null,
                        vICMSSTRet = (uf.Length > 0) ? (decimal?)itemNF.vICMSSTRet : null,
                        pFCPSTRet = null,
                        vBCFCPSTRet = null,
                        vFCPSTRet = null
                    };

                    break;

                // pRedBCST takes the same ICMS base-reduction percentage as pRedBC.
                case "70":

                    impostoItem.ICMS.ICMS70 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMS70
                    {
                        CST = itemNF.CST,
                        modBC = itemNF.ModBCIcms,
                        modBCST = itemNF.ModBCST,
                        orig = "0",
                        pICMS = Convert.ToDecimal(itemNF.AliquotaIcms.ToString("F2")),
                        pICMSST = Convert.ToDecimal(itemNF.AliquotaIcmsSubstTrib.ToString("F2")),
                        pMVAST = Convert.ToDecimal(itemNF.PercMvaSubstTrib.ToString("F2")),
                        pRedBC = Convert.ToDecimal(itemNF.PercRedBCIcms.ToString("F2")),
                        pRedBCST = Convert.ToDecimal(itemNF.PercRedBCIcms.ToString("F2")),
                        vBC = Convert.ToDecimal(itemNF.ValorBCIcms.ToString("F2")),
                        vBCST = Convert.ToDecimal(itemNF.ValorBCSubstTrib.ToString("F2")),
                        vICMS = Convert.ToDecimal(itemNF.ValorIcms.ToString("F2")),
                        vICMSST = Convert.ToDecimal(itemNF.ValorIcmsSubstTrib.ToString("F2")),
                        pFCP = vAliquotaFCP,
                        vBCFCP = vBCFCP,
                        vFCP = vFCP,
                        pFCPST = vAliquotaFCPST,
                        vBCFCPST = vBCFCPST,
                        vFCPST = vFCPST
                    };
                    break;

                // modBC is fixed at "3" whatever ModBCIcms holds. As in ICMS70, pRedBCST repeats
                // PercRedBCIcms.
                case "90":

                    impostoItem.ICMS.ICMS90 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMS90
                    {
                        CST = itemNF.CST,
                        modBC = "3",
                        modBCST = itemNF.ModBCST,
                        orig = "0",
                        pICMS = Convert.ToDecimal(itemNF.AliquotaIcms.ToString("F2")),
                        pICMSST = Convert.ToDecimal(itemNF.AliquotaIcmsSubstTrib.ToString("F2")),
                        pMVAST = Convert.ToDecimal(itemNF.PercMvaSubstTrib.ToString("F2")),
                        pRedBC = Convert.ToDecimal(itemNF.PercRedBCIcms.ToString("F2")),
                        pRedBCST = Convert.ToDecimal(itemNF.PercRedBCIcms.ToString("F2")),
                        vBC = Convert.ToDecimal(itemNF.ValorBCIcms.ToString("F2")),
                        vICMS = Convert.ToDecimal(itemNF.ValorIcms.ToString("F2")),
                        vICMSST = Convert.ToDecimal(itemNF.ValorIcmsSubstTrib.ToString("F2")),
                        vBCST = Convert.ToDecimal(itemNF.ValorBCSubstTrib.ToString("F2")),
                        pFCP = vAliquotaFCP,
                        vBCFCP = vBCFCP,
                        vFCP = vFCP,
                        pFCPST = vAliquotaFCPST,
                        vBCFCPST = vBCFCPST,
                        vFCPST = vFCPST
                    };

                    break;

                // The credit rate is fixed at 3.95%. The credit value is TotalItem × 0.0395,
                // computed in double and rounded through F2: a TotalItem of 200 gives 7.90.
                case "101":
                   
                    impostoItem.ICMS.ICMSSN101 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMSSN101
                    {
                        CSOSN = "101",
                        orig = "0",
                        pCredSN = Convert.ToDecimal((3.95m).ToString("F2")),
                        vCredICMSSN = Convert.ToDecimal((Convert.ToDouble(itemNF.TotalItem) * 0.0395).ToString("F2"))
                    };
                    break;

                case "102":

                    impostoItem.ICMS.ICMSSN102 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMSSN102
                    {
                        CSOSN = "102",
                        orig = "0"
                    };
                    break;

                // The retained fields are zero when uf is non-empty and null otherwise.
                case "500":

                    impostoItem.ICMS.ICMSSN500 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMSSN500
                    {
                        CSOSN = "500",
                        orig = "0",
                        vBCSTRet = (uf.Length > 0) ? (decimal?)0.0m : null,
                        pST = (uf.Length > 0) ? (decimal?)0.0m : null,
                        vICMSSTRet = (uf.Length > 0) ? (decimal?)0.0m : null
                    };
                    break;


                // pRedBC comes from the caller's percRedBCIcmsSimples, which is null when there is
                // no reduction. pCredSN and vCredICMSSN repeat the ICMS rate and value.
                case "900":

                    impostoItem.ICMS.ICMSSN900 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMSSN900
                    {
                        CSOSN = itemNF.CST,
                        modBC = "3",
                        modBCST = itemNF.ModBCST,
                        orig = "0",
                        pICMS = Convert.ToDecimal(itemNF.AliquotaIcms.ToString("F2")),
                        pICMSST = Convert.ToDecimal(itemNF.AliquotaIcmsSubstTrib.ToString("F2")),
                        pMVAST = Convert.ToDecimal(itemNF.PercMvaSubstTrib.ToString("F2")),
                        pRedBC = percRedBCIcmsSimples,
                        pRedBCST = Convert.ToDecimal(itemNF.PercRedBCIcms.ToString("F2")),
                        vBC = Convert.ToDecimal(itemNF.ValorBCIcms.ToString("F2")),
                        vICMS = Convert.ToDecimal(itemNF.ValorIcms.ToString("F2")),
                        vICMSST = Convert.ToDecimal(itemNF.ValorIcmsSubstTrib.ToString("F2")),
                        pCredSN = Convert.ToDecimal(itemNF.AliquotaIcms.ToString("F2")),
                        vBCST = Convert.ToDecimal(itemNF.ValorBCSubstTrib.ToString("F2")),
                        vCredICMSSN = Convert.ToDecimal(itemNF.ValorIcms.ToString("F2")),
                        pFCPST = vAliquotaFCPST,
                        vBCFCPST = vBCFCPST,
                        vFCPST = vFCPST
                    };
                    break;

                // CST "30" combined with CFOP "1403" is sent as "40". Other codes are kept as
                // given.
                default:

                    impostoItem.ICMS.ICMS40 = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.ICMS40
                    {
                        CST = (itemNF.CST == "30" && itemNF.CFOP == "1403") ? "40" : itemNF.CST,
                        orig = "0"
                    };

                    break;
            }
        }


        /// <summary>
        /// Returns 7 when the origin is one of the six listed UFs and the destination is not;
        /// otherwise it returns 12. So SP to BA gives 7, SP to RJ gives 12, and BA to SP gives 12.
        /// The match is on exact case.
        /// </summary>
        private static decimal Get_pICMSInter(string ufOrigem, string ufDestino)
        {
            if (ufOrigem.IN(new[] { "MG", "RJ", "SP", "PR", "SC", "RS" }) && !ufDestino.IN(new[] { "MG", "RJ", "SP", "PR", "SC", "RS" }))
            {
                return (decimal)7.0;
               
            }
            else
            {
                return (decimal)12.0;
            }
        }

        /// <summary>
        /// A positive PIS value goes out as PISAliq. Otherwise CSTs 04 to 09 go out as PISNT
        /// with their own CST, "99" goes out as PISAliq with all zeros, and any other CST goes out
        /// as PISNT with "07".
        /// </summary>
        private static void MontarTagSoldarenImpostoPis(NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.imposto impostoItem, NFBaseItens itemNF)
        {
            if (itemNF.PisValor > 0)
            {
                impostoItem.PIS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PIS
                {
                    PISAliq = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PISAliq
                    {
                        CST = itemNF.PisCST,
                        pPIS = Convert.ToDecimal(itemNF.PisAliquota.ToString("F2")),
                        vBC = Convert.ToDecimal(itemNF.PisBaseCalculo.ToString("F2")),
                        vPIS = Convert.ToDecimal(itemNF.PisValor.ToString("F2"))
                    }
                };
            }
            else
            {
                if (itemNF.PisCST.IN(new[] { "04", "05", "06", "07", "08", "09" }))
                {
                    impostoItem.PIS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PIS
                    {
                        PISNT = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PISNT
                        {
                            CST = itemNF.PisCST
                        }
                    };
                }
                else if (itemNF.PisCST == "99")
                {
                    impostoItem.PIS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PIS
                    {
                        PISAliq = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PISAliq
                        {
                            CST = itemNF.PisCST,
                            pPIS = Convert.ToDecimal(0),
                            vBC = Convert.ToDecimal(0),
                            vPIS = Convert.ToDecimal(0)
                        }
                    };
                }
                else
                {
                    impostoItem.PIS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PIS
                    {
                        PISNT = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.PISNT
                        {
                            CST = "07"
                        }
                    };
                }
            }
        }

        /// <summary>
        /// Mirrors the PIS rules. A positive COFINS value gives COFINSAliq; otherwise codes 04 to
        /// 09 give COFINSNT, "99" gives a zeroed COFINSAliq, and anything else gives COFINSNT "07".
        /// Every CST here is read from PisCST.
        /// </summary>
        private static void MontarTagSoldarenImpostoCofins(NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.imposto impostoItem, NFBaseItens itemNF)
        {
            if (itemNF.CofinsValor > 0)
            {
                impostoItem.COFINS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINS
                {
                    COFINSAliq = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINSAliq
                    {
                        CST = itemNF.PisCST,
                        pCOFINS = Convert.ToDecimal(itemNF.CofinsAliquota.ToString("F2")),
                        vBC = Convert.ToDecimal(itemNF.CofinsBaseCalculo.ToString("F2")),
                        vCOFINS = Convert.ToDecimal(itemNF.CofinsValor.ToString("F2"))
                    }
                };
            }
            else
            {
                if (itemNF.PisCST.IN(new[] { "04", "05", "06", "07", "08", "09" }))
                {
                    impostoItem.COFINS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINS
                    {
                        COFINSNT = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINSNT
                        {
                            CST = itemNF.PisCST
                        }
                    };
                }
                else if (itemNF.PisCST == "99")
                {
                    impostoItem.COFINS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINS
                    {
                        COFINSAliq = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINSAliq
                        {
                            CST = itemNF.PisCST,
                            pCOFINS = Convert.ToDecimal(0),
                            vBC = Convert.ToDecimal(0),
                            vCOFINS = Convert.ToDecimal(0)
                        }
                    };
                }
                else
                {
                    impostoItem.COFINS = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINS
                    {
                        COFINSNT = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.COFINSNT
                        {
                            CST = "07"
                        }
                    };
                }
            }
        }

        /// <summary>
        /// cEnq is fixed at "999". CST is "00" when tpNF is "0" and "50" otherwise. The IpiValor
        /// check repeats the caller's guard.
        /// </summary>
        private static void MontarTagSoldarenImpostoIpi(NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.imposto impostoItem, NFBaseItens itemNF)
        {
            if (itemNF.IpiValor > 0)
            {
                impostoItem.IPI = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.IPI
                {
                    cEnq = "999",
                    IPITrib = new NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao.IPITrib
                    {
                        CST = _nfe.infNFe.ide.tpNF == "0" ? "00" : "50",
                        pIPI = Convert.ToDecimal(itemNF.IpiAliquota.ToString("F2")),
                        vBC = Convert.ToDecimal(itemNF.IpiBaseCalculo.ToString("F2")),
                        vIPI = Convert.ToDecimal(itemNF.IpiValor.ToString("F2")),
                        qUnid = null,
                        vUnid = null
                    }
                };
            }
        }

        /// <summary>
        /// Totals come from the header, each rounded through F2 except vFCP, which is converted
        /// without rounding. vICMSDeson gets the local zero, and vII and vFCPSTRet are fixed at
        /// zero. For finalidade "4", the header IPI goes to vIPIDevol and vIPI is zero; for other
        /// finalidades it is the other way round.
        /// </summary>
        private static void MontarTagIcmsTot(NFBaseCab nfCab)
        {
            decimal? vIPiDev;

            vIPiDev = 0;

            _nfe.infNFe.total = new NFeLib.NFE.BaseNF.Informacoes.Totais.total
            {
                ICMSTot = new NFeLib.NFE.BaseNF.Informacoes.Totais.ICMSTot
                {
                    vBC = Convert.ToDecimal(nfCab.ValorBCIcms.ToString("F2")),
                    vBCST = Convert.ToDecimal(nfCab.ValorBCSubstTrib.ToString("F2")),
                    vCOFINS = Convert.ToDecimal(nfCab.ValorCofins.ToString("F2")),
                    vDesc = Convert.ToDecimal(nfCab.ValorDesconto.ToString("F2")),
                    vFrete = Convert.ToDecimal(nfCab.ValorFrete.ToString("F2")),
                    vICMS = Convert.ToDecimal(nfCab.ValorIcms.ToString("F2")),
                    vICMSDeson = vIPiDev,
                    vII = 0.00m,
                    vIPI = (_nfe.infNFe.ide.finNFe == "4") ? 0.00m : Convert.ToDecimal(nfCab.ValorIpi.ToString("0.00")),
                    vNF = Convert.ToDecimal(nfCab.TotalNF.ToString("F2")),
                    vOutro = Convert.ToDecimal(nfCab.ValorOutro.ToString("F2")),
                    vPIS = Convert.ToDecimal(nfCab.ValorPis.ToString("F2")),
                    vProd = Convert.ToDecimal(nfCab.ValorProd.ToString("F2")),
                    vSeg = Convert.ToDecimal(nfCab.ValorSeguro.ToString("F2")),
                    vST = Convert.ToDecimal(nfCab.ValorIcmsSubstTrib.ToString("F2")),
                    vTotTrib = Convert.ToDecimal(nfCab.ValorTotTributo.ToString("F2")),
                    vFCP = Convert.ToDecimal(nfCab.ValorFCP),
                    vFCPSTRet = 0.00m,
                    vFCPST = Convert.ToDecimal(nfCab.ValorSubstTribFCP.ToString("F2")),
                    vIPIDevol = (_nfe.infNFe.ide.finNFe == "4") ? Convert.ToDecimal(nfCab.ValorIpi.ToString("0.00")) : 0.00m
                }
            };

            if (_nfe.infNFe.ide.idDest == "2" && !_nfe.infNFe.dest.indIEDest.IN(new[] { "1", "2" })
                && _nfe.infNFe.ide.indFinal != "0" && _nfe.infNFe.ide.finNFe != "4")
            {

                // Every soldaren has ICMSUFDest here because the item loop used the same condition.
                // vFCP and vFCPST are zeroed, and vICMS becomes the sum of the items' interstate
                // ICMS.
                _nfe.infNFe.total.ICMSTot.vICMSUFDest = _nfe.infNFe.soldaren.Sum(o => o.imposto.ICMSUFDest.vICMSUFDest);
                _nfe.infNFe.total.ICMSTot.vFCPUFDest = _nfe.infNFe.soldaren.Sum(o => o.imposto.ICMSUFDest.vFCPUFDest);
                _nfe.infNFe.total.ICMSTot.vICMSUFRemet = _nfe.infNFe.soldaren.Sum(o => o.imposto.ICMSUFDest.vICMSUFRemet);
                _nfe.infNFe.total.ICMSTot.vFCP = 0.00m;
                _nfe.infNFe.total.ICMSTot.vFCPST = 0.00m;
                // The float sum is formatted to two decimals: items of 12.004 and 6.003 give
                // 18.007, which becomes 18.01.
                _nfe.infNFe.total.ICMSTot.vICMS = Convert.ToDecimal(vIcmsDest.ToString("F2"));
            }


        }

        /// <summary>
        /// Model 65 gets only modFrete "9". For model 55, modFrete comes from transporte, or is "1"
        /// when transporte is null.
        /// </summary>
        private static void MontarTagTransp(NFeTransporte transporte, EvveTia.Classes.Geral.Pessoa transportadora, string modNF)
        {
            _nfe.infNFe.transp = new NFeLib.NFE.BaseNF.Informacoes.TranspVolumes.transp();

            if (modNF == "55")
            {
                if (transporte != null)
                {
                    _nfe.infNFe.transp.modFrete = transporte.ModFrete;
                }
                else
                {
                    _nfe.infNFe.transp.modFrete = "1";
                }
                
                // The carrier's Cpf field goes to CNPJ. IE may be null, but UF, Endereco,
                // NomeCidade and Nome must be non-null.
                if (transportadora != null)
                {
                    _nfe.infNFe.transp.transporta = new NFeLib.NFE.BaseNF.Informacoes.TranspVolumes.transporta
                    {
                        CPF = null,
                        CNPJ = transportadora.Cpf,
                        IE = (transportadora.IE != null) ? transportadora.IE.Trim().LimparTexto(false) : null,
                        UF = transportadora.UF.Trim().LimparTexto(false),
                        xEnder = transportadora.Endereco.Trim().LimparTexto(false),
                        xMun = transportadora.NomeCidade.Trim().LimparTexto(false),
                        xNome = transportadora.Nome.Trim().LimparTexto(false)
                    };
                }

                if (transporte != null)
                { 
                    // A volume block is written when QuantVolumes is positive or Especie is
                    // non-blank; Especie and Marca must be non-null. nVol, pesoB and pesoL become
                    // null when not positive, so those tags are left out. For example, a PesoBruto
                    // of 0 leaves pesoB null while QuantVolumes still goes out.
                    if (transporte.QuantVolumes > 0 || transporte.Especie.Trim().Length > 0)
                    {
                        string nVol = null;
                        if (transporte.NumeroVolumes > 0)
                        {
                            nVol = transporte.NumeroVolumes.ToString();
                        }

                        decimal? pesoB = null;
                        pesoB = default(decimal?);
                        if ((transporte.PesoBruto > 0))
                        {
                            pesoB = Convert.ToDecimal(transporte.PesoBruto);
                        }

                        decimal? pesoL = null;
                        pesoL = default(decimal?);
                        if ((transporte.PesoLiquido > 0))
                        {
                            pesoL = Convert.ToDecimal(transporte.PesoLiquido);
                        }

                        _nfe.infNFe.transp.vol = new NFeLib.NFE.BaseNF.Informacoes.TranspVolumes.vol
                        {
                            qVol = transporte.QuantVolumes,
                            esp = transporte.Especie.Trim().LimparTexto(false),
                            lacres = null,
                            marca = (transporte.Marca.Trim().Length > 0) ? transporte.Marca.Trim().LimparTexto(false) : null,
                            nVol = nVol,
                            pesoB = pesoB,
                            pesoL = pesoL
                        };
                    }
                }
            }
            else
            {
                _nfe.infNFe.transp.modFrete = "9";
            }
        }
    }
}
