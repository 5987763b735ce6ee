// Stands in for NFeLib: the NF-e 4.00 invoice model, serialised with XmlSerializer (element names are
// the class and property names, as in the schema). Only the members the callers use.
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using NFeLib.NFE.BaseNF;
using NFeLib.NFE.BaseNF.Informacoes;
using NFeLib.NFE.BaseNF.Informacoes.Identificacao;
using NFeLib.NFE.BaseNF.Informacoes.Emitente;
using NFeLib.NFE.BaseNF.Informacoes.Destinatario;
using NFeLib.NFE.BaseNF.Informacoes.Detalhes;
using NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao;
using NFeLib.NFE.BaseNF.Informacoes.Totais;
using NFeLib.NFE.BaseNF.Informacoes.TranspVolumes;
using NFeLib.NFE.BaseNF.Informacoes.PagCobranca;
using NFeLib.NFE.BaseNF.Informacoes.Observacoes;
using NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento;
using NFeLib.NFE.BaseNF.Servicos.Inutilizacao;

namespace NFeLib.NFE.BaseNF
{
    [Serializable]
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe")]
    public partial class NFe
    {
        public infNFe infNFe { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes
{
    [Serializable]
    public partial class infNFe
    {
        [XmlAttribute]
        public string versao { get; set; }
        [XmlAttribute]
        public string Id { get; set; }
        // Schema order: ide, emit, dest, det, total, transp, pag, infAdic, infRespTec.
        public ide ide { get; set; }
        public emit emit { get; set; }
        public dest dest { get; set; }
        [XmlElement("det")]
        public List<soldaren> soldaren { get; set; }
        public total total { get; set; }
        public transp transp { get; set; }
        public pag pag { get; set; }
        public infAdic infAdic { get; set; }
        public infRespTec infRespTec { get; set; }
    }

    [Serializable]
    public partial class infRespTec
    {
        public string CNPJ { get; set; }
        public string xContato { get; set; }
        public string email { get; set; }
        public string fone { get; set; }
    }

    /// <summary>An address (the schema's TEndereco): enderEmit and enderDest.</summary>
    [Serializable]
    public abstract class TEndereco
    {
        public string xLgr { get; set; }
        public string nro { get; set; }
        public string xCpl { get; set; }
        public string xBairro { get; set; }
        public string cMun { get; set; }
        public string xMun { get; set; }
        public string UF { get; set; }
        public string CEP { get; set; }
        public string cPais { get; set; }
        public string xPais { get; set; }
        public string fone { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.Identificacao
{
    [Serializable]
    public partial class ide
    {
        public string cUF { get; set; }
        public string cNF { get; set; }
        public string natOp { get; set; }
        public string mod { get; set; }
        public string serie { get; set; }
        public string nNF { get; set; }
        public string dhEmi { get; set; }
        public string dhSaiEnt { get; set; }
        public string tpNF { get; set; }
        public string idDest { get; set; }
        public string cMunFG { get; set; }
        public string tpImp { get; set; }
        public string tpEmis { get; set; }
        public string cDV { get; set; }
        public string tpAmb { get; set; }
        public string finNFe { get; set; }
        public string indFinal { get; set; }
        public string indPres { get; set; }
        public string procEmi { get; set; }
        public string verProc { get; set; }
        public string dhCont { get; set; }
        public string xJust { get; set; }
        [XmlElement("NFref")]
        public List<NFref> NFref { get; set; }
    }

    [Serializable]
    public partial class NFref
    {
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.Emitente
{
    [Serializable]
    public partial class emit
    {
        public string CNPJ { get; set; }
        public string CRT { get; set; }
        public string IE { get; set; }
        public enderEmit enderEmit { get; set; }
        public string xFant { get; set; }
        public string xNome { get; set; }
    }

    [Serializable]
    public partial class enderEmit : TEndereco
    {
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.Destinatario
{
    [Serializable]
    public partial class dest
    {
        public string CNPJ { get; set; }
        public string CPF { get; set; }
        public string xNome { get; set; }
        public enderDest enderDest { get; set; }
        public string indIEDest { get; set; }
        public string IE { get; set; }
        public string email { get; set; }
    }

    [Serializable]
    public partial class enderDest : TEndereco
    {
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.Detalhes
{
    [Serializable]
    public partial class soldaren
    {
        [XmlAttribute]
        public string nItem { get; set; }
        public prod prod { get; set; }
        public imposto imposto { get; set; }
        public impostoDevol impostoDevol { get; set; }
    }

    [Serializable]
    public partial class prod
    {
        public string cProd { get; set; }
        public string cEAN { get; set; }
        public string xProd { get; set; }
        public string NCM { get; set; }
        public string CEST { get; set; }
        public string cBenef { get; set; }
        public string CFOP { get; set; }
        public string uCom { get; set; }
        public decimal? qCom { get; set; }
        public decimal? vUnCom { get; set; }
        public decimal? vProd { get; set; }
        public string cEANTrib { get; set; }
        public string uTrib { get; set; }
        public decimal? qTrib { get; set; }
        public decimal? vUnTrib { get; set; }
        public decimal? vFrete { get; set; }
        public decimal? vSeg { get; set; }
        public decimal? vDesc { get; set; }
        public decimal? vOutro { get; set; }
        public string indTot { get; set; }
        [XmlElement("rastro")]
        public List<rastro> rastro { get; set; }
        [XmlElement("med")]
        public List<med> med { get; set; }
    }

    [Serializable]
    public partial class med
    {
        public string cProdANVISA { get; set; }
        public decimal? vPMC { get; set; }
    }

    [Serializable]
    public partial class rastro
    {
        public string nLote { get; set; }
        public decimal? qLote { get; set; }
        public string dFab { get; set; }
        public string dVal { get; set; }
        public string cAgreg { get; set; }
    }

    [Serializable]
    public partial class impostoDevol
    {
        public decimal? pDevol { get; set; }
        public IPIDevolvido IPI { get; set; }
    }

    [Serializable]
    public partial class IPIDevolvido
    {
        public decimal? vIPIDevol { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.Detalhes.Tributacao
{
    [Serializable]
    public partial class imposto
    {
        public decimal? vTotTrib { get; set; }
        public ICMS ICMS { get; set; }
        public IPI IPI { get; set; }
        public PIS PIS { get; set; }
        public COFINS COFINS { get; set; }
        public ICMSUFDest ICMSUFDest { get; set; }
    }

    [Serializable]
    public partial class ICMS
    {
        public ICMS00 ICMS00 { get; set; }
        public ICMS10 ICMS10 { get; set; }
        public ICMS20 ICMS20 { get; set; }
        public ICMS40 ICMS40 { get; set; }
        public ICMS60 ICMS60 { get; set; }
        public ICMS70 ICMS70 { get; set; }
        public ICMS90 ICMS90 { get; set; }
        public ICMSSN101 ICMSSN101 { get; set; }
        public ICMSSN102 ICMSSN102 { get; set; }
        public ICMSSN500 ICMSSN500 { get; set; }
        public ICMSSN900 ICMSSN900 { get; set; }
    }

    // A group that opens with all of another group's members derives from it: XmlSerializer writes
    // the base class's members first, so the elements keep the schema order.
    [Serializable]
    public partial class ICMS00 : ICMS40
    {
        public string modBC { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pICMS { get; set; }
        public decimal? vICMS { get; set; }
        public decimal? pFCP { get; set; }
        public decimal? vFCP { get; set; }
    }

    [Serializable]
    public partial class ICMS10 : ICMS40
    {
        public string modBC { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pICMS { get; set; }
        public decimal? vICMS { get; set; }
        public decimal? vBCFCP { get; set; }
        public decimal? pFCP { get; set; }
        public decimal? vFCP { get; set; }
        public string modBCST { get; set; }
        public decimal? pMVAST { get; set; }
        public decimal? pRedBCST { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? pICMSST { get; set; }
        public decimal? vICMSST { get; set; }
        public decimal? pFCPST { get; set; }
        public decimal? vFCPST { get; set; }
    }

    [Serializable]
    public partial class ICMS20 : ICMS40
    {
        public string modBC { get; set; }
        public decimal? pRedBC { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pICMS { get; set; }
        public decimal? vICMS { get; set; }
        public decimal? vBCFCP { get; set; }
        public decimal? pFCP { get; set; }
        public decimal? vFCP { get; set; }
    }

    [Serializable]
    public partial class ICMS40
    {
        public string orig { get; set; }
        public string CST { get; set; }
    }

    [Serializable]
    public partial class ICMS60 : ICMS40
    {
        public decimal? vBCSTRet { get; set; }
        public decimal? pST { get; set; }
        public decimal? vICMSSubstituto { get; set; }
        public decimal? vICMSSTRet { get; set; }
        public decimal? vBCFCPSTRet { get; set; }
        public decimal? pFCPSTRet { get; set; }
        public decimal? vFCPSTRet { get; set; }
    }

    [Serializable]
    public partial class ICMS70 : ICMS20
    {
        public string modBCST { get; set; }
        public decimal? pMVAST { get; set; }
        public decimal? pRedBCST { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? pICMSST { get; set; }
        public decimal? vICMSST { get; set; }
        public decimal? vBCFCPST { get; set; }
        public decimal? pFCPST { get; set; }
        public decimal? vFCPST { get; set; }
    }

    [Serializable]
    public partial class ICMS90 : ICMS40
    {
        public string modBC { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pRedBC { get; set; }
        public decimal? pICMS { get; set; }
        public decimal? vICMS { get; set; }
        public decimal? vBCFCP { get; set; }
        public decimal? pFCP { get; set; }
        public decimal? vFCP { get; set; }
        public string modBCST { get; set; }
        public decimal? pMVAST { get; set; }
        public decimal? pRedBCST { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? pICMSST { get; set; }
        public decimal? vICMSST { get; set; }
        public decimal? vBCFCPST { get; set; }
        public decimal? pFCPST { get; set; }
        public decimal? vFCPST { get; set; }
    }

    [Serializable]
    public partial class ICMSSN101 : ICMSSN102
    {
        public decimal? pCredSN { get; set; }
        public decimal? vCredICMSSN { get; set; }
    }

    [Serializable]
    public partial class ICMSSN102
    {
        public string orig { get; set; }
        public string CSOSN { get; set; }
    }

    [Serializable]
    public partial class ICMSSN500 : ICMSSN102
    {
        public decimal? vBCSTRet { get; set; }
        public decimal? pST { get; set; }
        public decimal? vICMSSTRet { get; set; }
    }

    [Serializable]
    public partial class ICMSSN900 : ICMSSN102
    {
        public string modBC { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pRedBC { get; set; }
        public decimal? pICMS { get; set; }
        public decimal? vICMS { get; set; }
        public string modBCST { get; set; }
        public decimal? pMVAST { get; set; }
        public decimal? pRedBCST { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? pICMSST { get; set; }
        public decimal? vICMSST { get; set; }
        public decimal? vBCFCPST { get; set; }
        public decimal? pFCPST { get; set; }
        public decimal? vFCPST { get; set; }
        public decimal? pCredSN { get; set; }
        public decimal? vCredICMSSN { get; set; }
    }

    [Serializable]
    public partial class ICMSUFDest
    {
        public decimal vBCUFDest { get; set; }
        public decimal vBCFCPUFDest { get; set; }
        public decimal pFCPUFDest { get; set; }
        public decimal pICMSUFDest { get; set; }
        public decimal pICMSInter { get; set; }
        public decimal pICMSInterPart { get; set; }
        public decimal vFCPUFDest { get; set; }
        public decimal vICMSUFDest { get; set; }
        public decimal vICMSUFRemet { get; set; }
    }

    [Serializable]
    public partial class PIS
    {
        public PISAliq PISAliq { get; set; }
        public PISNT PISNT { get; set; }
    }

    [Serializable]
    public partial class PISAliq
    {
        public string CST { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pPIS { get; set; }
        public decimal? vPIS { get; set; }
    }

    [Serializable]
    public partial class PISNT
    {
        public string CST { get; set; }
    }

    [Serializable]
    public partial class COFINS
    {
        public COFINSAliq COFINSAliq { get; set; }
        public COFINSNT COFINSNT { get; set; }
    }

    [Serializable]
    public partial class COFINSAliq
    {
        public string CST { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pCOFINS { get; set; }
        public decimal? vCOFINS { get; set; }
    }

    [Serializable]
    public partial class COFINSNT
    {
        public string CST { get; set; }
    }

    [Serializable]
    public partial class IPI
    {
        public string cEnq { get; set; }
        public IPITrib IPITrib { get; set; }
    }

    [Serializable]
    public partial class IPITrib
    {
        public string CST { get; set; }
        public decimal? vBC { get; set; }
        public decimal? pIPI { get; set; }
        public decimal? qUnid { get; set; }
        public decimal? vUnid { get; set; }
        public decimal? vIPI { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.Totais
{
    [Serializable]
    public partial class total
    {
        public ICMSTot ICMSTot { get; set; }
    }

    [Serializable]
    public partial class ICMSTot
    {
        public decimal? vBC { get; set; }
        public decimal? vICMS { get; set; }
        public decimal? vICMSDeson { get; set; }
        public decimal? vFCPUFDest { get; set; }
        public decimal? vICMSUFDest { get; set; }
        public decimal? vICMSUFRemet { get; set; }
        public decimal? vFCP { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? vST { get; set; }
        public decimal? vFCPST { get; set; }
        public decimal? vFCPSTRet { get; set; }
        public decimal? vProd { get; set; }
        public decimal? vFrete { get; set; }
        public decimal? vSeg { get; set; }
        public decimal? vDesc { get; set; }
        public decimal? vII { get; set; }
        public decimal? vIPI { get; set; }
        public decimal? vIPIDevol { get; set; }
        public decimal? vPIS { get; set; }
        public decimal? vCOFINS { get; set; }
        public decimal? vOutro { get; set; }
        public decimal? vNF { get; set; }
        public decimal? vTotTrib { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.TranspVolumes
{
    [Serializable]
    public partial class transp
    {
        public string modFrete { get; set; }
        public transporta transporta { get; set; }
        public vol vol { get; set; }
    }

    [Serializable]
    public partial class transporta
    {
        public string CNPJ { get; set; }
        public string CPF { get; set; }
        public string xNome { get; set; }
        public string IE { get; set; }
        public string xEnder { get; set; }
        public string xMun { get; set; }
        public string UF { get; set; }
    }

    [Serializable]
    public partial class vol
    {
        public decimal? qVol { get; set; }
        public string esp { get; set; }
        public string marca { get; set; }
        public string nVol { get; set; }
        public decimal? pesoL { get; set; }
        public decimal? pesoB { get; set; }
        public string lacres { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.PagCobranca
{
    [Serializable]
    public partial class pag
    {
        [XmlElement("detPag")]
        public List<soldarenPag> soldarenPag { get; set; } = new List<soldarenPag>();
    }

    /// <summary>One payment (the detPag group).</summary>
    [Serializable]
    public partial class soldarenPag
    {
        public decimal? vPag { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Informacoes.Observacoes
{
    [Serializable]
    public partial class infAdic
    {
        public string infAdFisco { get; set; }
        public string infCpl { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento
{
    [Serializable]
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe")]
    public partial class evento
    {
        [XmlAttribute]
        public string versao { get; set; }
        public infEventoEnv infEvento { get; set; }
    }

    [Serializable]
    public partial class infEventoEnv
    {
        [XmlAttribute]
        public string Id { get; set; }
        // Schema order: cOrgao, tpAmb, CNPJ or CPF, chNFe, dhEvento, tpEvento, nSeqEvento, verEvento, detEvento.
        public string cOrgao { get; set; }
        public string tpAmb { get; set; }
        public string CNPJ { get; set; }
        public string CPF { get; set; }
        public string chNFe { get; set; }
        public string dhEvento { get; set; }
        public string tpEvento { get; set; }
        public string nSeqEvento { get; set; }
        public string verEvento { get; set; }
        [XmlElement("detEvento")]
        public detEvento soldarenEvento { get; set; } = new detEvento();
    }

    [Serializable]
    public partial class detEvento
    {
        [XmlAttribute]
        public string versao { get; set; }
        public string descEvento { get; set; }
        public string nProt { get; set; }
        public string xCondUso { get; set; }
        public string xCorrecao { get; set; }
        public string xJust { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Servicos.Inutilizacao
{
    [Serializable]
    public partial class inutNFe
    {
        [XmlAttribute]
        public string versao { get; set; }
        public infInutEnv infInut { get; set; }
    }

    [Serializable]
    public partial class infInutEnv
    {
        [XmlAttribute]
        public string Id { get; set; }
        public string CNPJ { get; set; }
        public string ano { get; set; }
        public string cUF { get; set; }
        public string mod { get; set; }
        public string nNFFin { get; set; }
        public string nNFIni { get; set; }
        public string serie { get; set; }
        public string tpAmb { get; set; }
        public string xJust { get; set; }
        public string xServ { get; set; }
    }

}

namespace NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe
{
    /// <summary>Query of the distribution service: from an NSU, or one access key.</summary>
    [Serializable]
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe")]
    public partial class distDFeInt
    {
        [XmlAttribute]
        public string versao { get; set; }
        public string tpAmb { get; set; }
        public string cUFAutor { get; set; }
        public string CNPJ { get; set; }
        public distNSU distNSU { get; set; }
        public consChNFe consChNFe { get; set; }
    }

    [Serializable]
    public partial class distNSU
    {
        public string ultNSU { get; set; }
    }

    [Serializable]
    public partial class consChNFe
    {
        public string chNFe { get; set; }
    }

    [Serializable]
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe")]
    public partial class retDistDFeInt
    {
        public string cStat { get; set; }
        public string xMotivo { get; set; }
        public string ultNSU { get; set; }
        public string maxNSU { get; set; }
        public loteDistDFeInt loteDistDFeInt { get; set; } = new loteDistDFeInt();
    }

    [Serializable]
    public partial class loteDistDFeInt
    {
        [XmlElement("docZip")]
        public List<docZip> docZip { get; set; } = new List<docZip>();
    }

    /// <summary>One document: base64 of its gzip, with its NSU and schema name.</summary>
    [Serializable]
    public partial class docZip
    {
        [XmlAttribute]
        public string NSU { get; set; }
        [XmlAttribute]
        public string schema { get; set; }
        [XmlText]
        public string Value { get; set; }
    }

    /// <summary>Summary of an NF-e for the interested party; NSU, dEmi and XmlProc are filled by the reader.</summary>
    [Serializable]
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe")]
    public partial class resNFe
    {
        [XmlIgnore]
        public string NSU { get; set; }
        public string chNFe { get; set; }
        public string CNPJ { get; set; }
        public string xNome { get; set; }
        public string IE { get; set; }
        [XmlIgnore]
        public DateTime dEmi { get; set; }
        public string tpNF { get; set; }
        public decimal vNF { get; set; }
        public string digVal { get; set; }
        public DateTime dhRecbto { get; set; }
        public string cSitNFe { get; set; }
        public string cSitConf { get; set; }
        [XmlIgnore]
        public System.Xml.XmlDocument XmlProc { get; set; }
    }
}
