/*
 * Holds one line item of a fiscal note. Its key is NumLanc, CodEmpresa, SeqItem, ChaveNFE and
 * NumNF, all marked CHAVE_PRIMARIA. Besides the product identity it carries per-item ICMS, ST,
 * IPI, FCP, PIS and COFINS fields, most naming their NF-e tag through Coluna. Lot details hang off
 * LotesProduto as NFBaseItensLote objects. Equals and GetHashCode compare product codes and note
 * number rather than the key, which decides how lists and hashed collections treat duplicates.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;

namespace EvveTia.Classes.Notas
{
    public class NFBaseItens 
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        /// <summary>
        /// A plain long, so an unset CodProduto is 0, and all items left unset match each other on
        /// this field in Equals.
        /// </summary>
        public long CodProduto { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        /// <summary>
        /// SeqItem takes the nItem tag. Together with the other key columns it separates two lines
        /// of the same product on one note, which Equals does not.
        /// </summary>
        [Coluna(CAMPO_NFE = "nItem", CHAVE_PRIMARIA = true)]
        public int SeqItem { get; set; }

        [Coluna(CAMPO_NFE = "chNFe",CHAVE_PRIMARIA = true)]
        public string ChaveNFE { get; set; }

        /// <summary>
        /// A string key from nNF, used by both Equals and GetHashCode.
        /// </summary>
        [Coluna(CAMPO_NFE = "nNF",CHAVE_PRIMARIA = true)]
        public string NumNF { get; set; }

        [Coluna(CAMPO_NFE = "cProd")]
        public string CodProdFornec { get; set; }

        [Coluna(CAMPO_NFE = "cEAN")]
        public string CodBarra { get; set; }

        [Coluna(CAMPO_NFE = "xProd")]
        public string DescrProdFornec { get; set; }

        [Coluna(CAMPO_NFE = "NCM")]
        public string CodNCM { get; set; }

        [Coluna(CAMPO_NFE = "cBenef")]
        public string CodBenef { get; set; }
        
        [Coluna(CAMPO_NFE = "CEST")]
        public string CEST { get; set; }

        [Coluna(CAMPO_NFE = "genero")]
        public string Genero { get; set; }

        [Coluna(CAMPO_NFE = "CFOP")]
        public string CFOP { get; set; }

        [Coluna(CAMPO_NFE = "uCom")]
        public string UniComer { get; set; }

        [Coluna(CAMPO_NFE = "qCom")]
        public float QtdComer { get; set; }

        [Coluna(CAMPO_NFE = "vUnCom")]
        public float ValorUnitComer { get; set; }

        [Coluna(CAMPO_NFE = "vDesc")]
        public float ValorDesconto { get; set; }

        [Coluna(CAMPO_NFE = "vProd")]
        public float ValorProd { get; set; }

        [Coluna(CAMPO_NFE = "orig")]
        public string Origem { get; set; }

        [Coluna(CAMPO_NFE = "CST")]
        public string CST { get; set; }

        [Coluna(CAMPO_NFE = "modBC")]
        public string ModBCIcms { get; set; }

        [Coluna(CAMPO_NFE = "pRedBC")]
        public float PercRedBCIcms { get; set; }

        [Coluna(CAMPO_NFE = "vBC")]
        public float ValorBCIcms { get; set; }

        [Coluna(CAMPO_NFE = "pICMS")]
        public float AliquotaIcms { get; set; }

        [Coluna(CAMPO_NFE = "vICMS")]
        public float ValorIcms { get; set; }

        [Coluna(CAMPO_NFE = "modBCST")]
        public string ModBCST { get; set; }

        [Coluna(CAMPO_NFE = "vBCST")]
        public float ValorBCSubstTrib { get; set; }

        [Coluna(CAMPO_NFE = "pICMSST")]
        public float AliquotaIcmsSubstTrib { get; set; }

        [Coluna(CAMPO_NFE = "vICMSST")]
        public float ValorIcmsSubstTrib { get; set; }

        [Coluna(CAMPO_NFE = "vOutro")]
        public float ValorOutro { get; set; }

        [Coluna(CAMPO_NFE = "vFrete")]
        public virtual float ValorFrete { get; set; }

        [Coluna(CAMPO_NFE = "vSeg")]
        public float ValorSeguro { get; set; }

        /// <summary>
        /// vBC and CST above belong to ICMS. The IPI fields use prefixed tags such as IPIvBC and
        /// IPICST, so the same names do not collide.
        /// </summary>
        [Coluna(CAMPO_NFE = "IPICST")]
        public string IpiCST { get; set; }

        [Coluna(CAMPO_NFE = "IPIvBC")]
        public float IpiBaseCalculo { get; set; }

        [Coluna(CAMPO_NFE = "IPIpIPI")]
        public float IpiAliquota { get; set; }

        [Coluna(CAMPO_NFE = "IPIvIPI")]
        public float IpiValor { get; set; }


        [Coluna(CAMPO_NFE = "vPMC")]
        public float PrecoMaximo { get; set; }

        [Coluna(CAMPO_NFE = "infAdProd")]
        public string InfAdicionais { get; set; }

        public float Quantidade { get; set; }
        public float ValorUnitario { get; set; }
        public float ValorAcrescimo { get; set; }
        public float TotalItem { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int TipoNF {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual string PisCST {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual float PisBaseCalculo {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual float PisAliquota {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual float PisValor {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual string CofinsCST {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual float CofinsBaseCalculo {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual float CofinsAliquota {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public virtual float CofinsValor {get;set;}

        [Coluna(NAO_MAPEADA = true)]
        public float PrecoVenda { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public float PrecoPromocao { get; set; }


        [Coluna(NAO_MAPEADA = true)]
        public virtual string PisCofins { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string TipoOperacao { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int CodNatOper { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string Status { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string MedControlado { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string CodSituacaoNF { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int RegimeTrib { get; set; }


        [Coluna(NAO_MAPEADA = true)]
        public float ValorTotTributo { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int CodPessoa { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string NomePessoa { get; set; }

        /// <summary>
        /// Has no initializer, so LotesProduto is null until assigned, and code reading lots must
        /// check for null before iterating.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public List<NFBaseItensLote> LotesProduto { get; set; }

        [Coluna(CAMPO_NFE = "pMVAST")] //Percentual da margem de valor Adicionado do ICMS ST
        public float PercMvaSubstTrib { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string CodigoPlanoConta { get; set; }

        #region TAG FCP - NFE V4.0.
        [Coluna(CAMPO_NFE = "pFCP")]
        public virtual float AliquotaFCP { get; set; }

        [Coluna(CAMPO_NFE = "vFCP")]
        public virtual float ValorFCP { get; set; }

        /// <summary>
        /// Unlike AliquotaFCP and ValorFCP, the ST FCP base, rate and value are not virtual, so
        /// subclasses cannot override them.
        /// </summary>
        [Coluna(CAMPO_NFE = "vBCFCPST")]
        public float ValorBCSubstTribFCP { get; set; }

        [Coluna(CAMPO_NFE = "pFCPST")]
        public float AliquotaSubstTribFCP { get; set; }

        [Coluna(CAMPO_NFE = "vFCPST")]
        public float ValorSubstTribFCP { get; set; }
        #endregion

        [Coluna(NAO_MAPEADA = true)]
        public Int32 Fracionado { get; set; }

        #region TAG ST RETIDO ENTREGA - NFE V4.0.
        
        [Coluna(CAMPO_NFE = "vBCSTRet")]
        public virtual float vBCSTRet { get; set; }

        [Coluna(CAMPO_NFE = "pST")]
        public float pST { get; set; }

        [Coluna(CAMPO_NFE = "vICMSSTRet")]
        public float vICMSSTRet { get; set; }

        [Coluna(CAMPO_NFE = "vICMSSubstituto")]
        public float vICMSSubstituto { get; set; }
        #endregion

        [Coluna(NAO_MAPEADA = true)]
        public string CstIPI { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string CstPis { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public virtual int QtdEmbCompra { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public bool IsSelected { get; set; }

        /// <summary>
        /// Reference equality short-circuits first, and a null or non-NFBaseItens argument gives
        /// false. Otherwise items match when CodProduto, CodProdFornec and NumNF all agree, with
        /// string == comparing by value and treating two nulls as equal. SeqItem, NumLanc and
        /// CodEmpresa are ignored. So two lines of product 501 with the same CodProdFornec on note
        /// 123 count as equal even at SeqItem 1 and 2, and List.Contains or a HashSet treats the
        /// second as a duplicate.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (this == obj)
                return true;
            
            NFBaseItens it = obj as NFBaseItens;
            if (it == null)
                return false;
            return it.CodProduto == this.CodProduto  && it.CodProdFornec == this.CodProdFornec && it.NumNF == this.NumNF;
        }
        /// <summary>
        /// Adds NumNF's hash, or 0 when NumNF is null, to CodProduto's hash. Both fields take part
        /// in Equals, so equal items always share a hash; leaving out CodProdFornec only makes more
        /// items share a bucket. Changing NumNF or CodProduto while an item sits in a hashed
        /// collection makes it unfindable there.
        /// </summary>
        public override int GetHashCode()
        {
            return (NumNF == null ? 0 : NumNF.GetHashCode())+CodProduto.GetHashCode();
        }
    }
}
