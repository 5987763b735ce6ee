/*
 * Describes one line item of a fiscal note as an abstract data class whose properties carry
 * AcessoDados.Field attributes. Each attribute marks a property as part of the key (IsPrimaryKey),
 * links it to an NF-e tag name (FieldNFE), or flags it with NotFieldSql. Derived classes inherit
 * every property and can override the seven virtual PIS, COFINS and PisCofins members. The class
 * holds only data, and none of its code reads the attributes.
 */
namespace EvveTia.Classes.BaseNFs
{
    /// <summary>
    /// Being abstract, it can only be used through a derived class.
    /// </summary>
    public abstract class NFBaseItens
    {
        /// <summary>
        /// Five properties carry IsPrimaryKey = true: NumLanc, CodEmpresa, SeqItem, ChaveNFE and
        /// NumNF. Together they are the key flagged for an item.
        /// </summary>
        [Classes.AcessoDados.Field(IsPrimaryKey = true)]
        public long NumLanc { get; set; }

        [Classes.AcessoDados.Field(IsPrimaryKey = true)]
        public int CodEmpresa { get; set; }

        /// <summary>
        /// CodProduto has no Field attribute at all, and neither do Quantidade, ValorUnitario,
        /// ValorAcrescimo and TotalItem further down; every other property has one.
        /// </summary>
        public long CodProduto { get; set; }

        /// <summary>
        /// DescricaoProduto is flagged NotFieldSql and has no FieldNFE name. The supplier's
        /// description linked to the xProd tag is held separately in DescrProdFornec.
        /// </summary>
        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public string DescricaoProduto { get; set; }

        /// <summary>
        /// SeqItem, ChaveNFE and NumNF are the only properties that set both FieldNFE and
        /// IsPrimaryKey, so the values linked to nItem, chNFe and nNF are also key parts.
        /// </summary>
        [Classes.AcessoDados.Field(FieldNFE = "nItem", IsPrimaryKey = true)]
        public int SeqItem { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "chNFe", IsPrimaryKey = true)]
        public string ChaveNFE { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "nNF", IsPrimaryKey = true)]
        public string NumNF { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "cProd")]
        public string CodProdFornec { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "cEAN")]
        public string CodBarra { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "xProd")]
        public string DescrProdFornec { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "NCM")]
        public string CodNCM { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "CEST")]
        public string CEST { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "genero")]
        public string Genero { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "CFOP")]
        public string CFOP { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "uCom")]
        public string UniComer { get; set; }

        /// <summary>
        /// Quantities, unit values and amounts from here down are float, which is single precision,
        /// so a value such as 0.1 is stored only approximately.
        /// </summary>
        [Classes.AcessoDados.Field(FieldNFE = "qCom")]
        public float QtdComer { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vUnCom")]
        public float ValorUnitComer { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vDesc")]
        public float ValorDesconto { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vProd")]
        public float ValorProd { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "orig")]
        public string Origem { get; set; }

        /// <summary>
        /// This CST stands next to the ICMS group that follows, while the IPI status code uses the
        /// separate tag name IPICST.
        /// </summary>
        [Classes.AcessoDados.Field(FieldNFE = "CST")]
        public string CST { get; set; }

        //ICMS
        [Classes.AcessoDados.Field(FieldNFE = "modBC")]
        public string ModBCIcms { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "pRedBC")]
        public float PercRedBCIcms { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vBC")]
        public float ValorBCIcms { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "pICMS")]
        public float AliquotaIcms { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vICMS")]
        public float ValorIcms { get; set; }

        /// <summary>
        /// ModBCST through ValorIcmsSubstTrib mirror the ICMS fields above for the substitution
        /// tax, each linked to its own ST-suffixed tag.
        /// </summary>
        [Classes.AcessoDados.Field(FieldNFE = "modBCST")]
        public string ModBCST { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vBCST")]
        public float ValorBCSubstTrib { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "pICMSST")]
        public float AliquotaIcmsSubstTrib { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vICMSST")]
        public float ValorIcmsSubstTrib { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vOutro")]
        public float ValorOutro { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vFrete")]
        public float ValorFrete { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vSeg")]
        public float ValorSeguro { get; set; }

        //IPI
        [Classes.AcessoDados.Field(FieldNFE = "IPICST")]
        public string IpiCST { get; set; }

        /// <summary>
        /// The IPI entries prefix their tag names with IPI. This keeps IPIvBC distinct from the vBC
        /// already linked to ValorBCIcms, and IPIpIPI and IPIvIPI follow the same pattern.
        /// </summary>
        [Classes.AcessoDados.Field(FieldNFE = "IPIvBC")]
        public float IpiBaseCalculo { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "IPIpIPI")]
        public float IpiAliquota { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "IPIvIPI")]
        public float IpiValor { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "vPMC")]
        public float PrecoMaximo { get; set; }

        [Classes.AcessoDados.Field(FieldNFE = "infAdProd")]
        public string InfAdicionais { get; set; }

        //Fora na NFE
        public float Quantidade { get; set; }

        /// <summary>
        /// The four values under the Fora na NFE heading carry no FieldNFE name, so unlike QtdComer
        /// and ValorUnitComer they are not tied to any NF-e tag.
        /// </summary>
        public float ValorUnitario { get; set; }

        public float ValorAcrescimo { get; set; }

        public float TotalItem { get; set; }

        //Não vai na NFE
        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public int TipoNF { get; set; }

        //Pis e Cofins
        [Classes.AcessoDados.Field(NotFieldSql=true)]
        public string PisCst { get; set; }

        /// <summary>
        /// The PIS and COFINS base, rate and value properties are virtual, so a derived class can
        /// replace their accessors, for example to compute PisValor from PisBaseCalculo and
        /// PisAliquota instead of storing it.
        /// </summary>
        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public virtual float PisBaseCalculo { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public virtual float PisAliquota { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public virtual float PisValor { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public string CofinsCst { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public virtual float CofinsBaseCalculo { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public virtual float CofinsAliquota { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public virtual float CofinsValor { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public float PrecoVenda { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public float PrecoPromocao { get; set; }

        /// <summary>
        /// PisCofins is also virtual and NotFieldSql, so it follows the same override rule as the
        /// PIS and COFINS amounts.
        /// </summary>
        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public virtual string PisCofins { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public string TipoOperacao { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public int CodNatOper { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public string Status { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public string MedControlado { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public string CodSituacaoNF { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public int RegimeTrib { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public float ValorTotTributo { get; set; }

        /// <summary>
        /// Every property from TipoNF down to NomePessoa carries NotFieldSql = true.
        /// </summary>
        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public int CodPessoa { get; set; }

        [Classes.AcessoDados.Field(NotFieldSql = true)]
        public string NomePessoa { get; set; }
    }
}
