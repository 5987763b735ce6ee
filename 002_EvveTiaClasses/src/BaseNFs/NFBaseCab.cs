/*
 * Defines the shared header fields of an invoice (nota fiscal) record and two lookups for the next
 * invoice number and the current series of a company. Subclasses inherit the header properties.
 * The Field attributes carry either an FieldNFE tag name or a NotFieldSql flag for whatever code
 * reads these properties. The two static methods both read the NFSaidaCab table, whichever
 * subclass calls them, and turn the scalar result into a string.
 */
using System;
using System.Data;
using System.Linq;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.BaseNFs
{
    /// <summary>
    /// Abstract, so only a subclass is created. NatOperacao, CodSituacaoNF, RegimeTrib and
    /// SignatureAut are virtual so a subclass can change how they are read or stored.
    /// </summary>
    public  abstract class NFBaseCab
    {
        #region Campos e Propiedades
            public long NumLanc { get; set; }
            public int CodPessoa { get; set; }
            public int CodEmpresa { get; set; }
            public string ChaveNFE { get; set; }
            /// <summary>
            /// FieldNFE holds the tag name linked to this property; the monetary properties below
            /// follow the same pattern with vProd, vFrete and so on.
            /// </summary>
            [Field(FieldNFE="nNF")]
            public string NumNF { get; set; }
            [Field(FieldNFE="serie")]
            public string SerieNF { get; set; }
            public DateTime DataEmissao { get; set; }
            public DateTime DataLanc { get; set; }
            public string HoraLanc { get; set; }

            [Field(FieldNFE = "vProd")]
            public float ValorProd { get; set; }

            [Field(FieldNFE = "vFrete")]
            public float ValorFrete { get; set; }

            [Field(FieldNFE = "vSeg")]
            public float ValorSeguro { get; set; }

            [Field(FieldNFE = "vDesc")]
            public float ValorDesconto { get; set; }
            [Field(FieldNFE = "vOutro")]
            public float ValorOutro { get; set; }
            [Field(FieldNFE = "vNF")]
            public float TotalNF { get; set; }
            [Field(FieldNFE = "vBC")]
            public float ValorBCIcms { get; set; }
            [Field(FieldNFE = "vICMS")]
            public float ValorIcms { get; set; }
            [Field(FieldNFE = "vBCST")]
            public float ValorBCSubstTrib { get; set; }
            [Field(FieldNFE = "vST")]
            public float ValorIcmsSubstTrib { get; set; }
            [Field(FieldNFE = "vIPI")]
            public float ValorIpi { get; set; }
            [Field(FieldNFE = "infAdic")]
            public string InfAdicionais { get; set; }
            /// <summary>
            /// Every property from here down, except Status and TipoNF, carries NotFieldSql = true,
            /// unlike the ones above.
            /// </summary>
            [Field(NotFieldSql = true)]
            public string NomePessoa { get; set; }
            [Field(NotFieldSql = true)]
            public string NomeEmpresa{ get; set; }
            [Field(NotFieldSql = true)]
            public string versaoNfe { get; set; }
            [Field(NotFieldSql = true)]
            public  virtual string NatOperacao { get; set; }
            [Field(NotFieldSql = true)]
             public string CodMunicipio { get; set; }
            [Field(NotFieldSql = true)]
            public int DvChave { get; set; }
            public string Status { get; set; }
            public int TipoNF { get; set; }
            [Field(NotFieldSql=true)]
            public float ValorPis { get; set; }
            [Field(NotFieldSql = true)]
            public float ValorCofins { get; set; }
            [Field(NotFieldSql = true)]
            public string ModeloNF { get; set; }
            [Field(NotFieldSql = true)]
            public string IndicadorEmitenteNF { get; set; }
            [Field(NotFieldSql = true)]
            public string CNPJCPF { get; set; }

            [Field(NotFieldSql=true)]
            public virtual string CodSituacaoNF { get; set; }
            [Field(NotFieldSql = true)]
            public string TipoOperacao { get; set; }
            [Field(NotFieldSql = true)]
            public virtual int RegimeTrib { get; set; }

            [Field(NotFieldSql = true)]
            public virtual string SignatureAut { get; set; }
            [Field(NotFieldSql = true)]
            public string CpfPessoa { get; set; }
            [Field(NotFieldSql = true)]
            public float ValorTotTributo { get; set; }
            [Field(NotFieldSql = true)]
            public string TipoEmissao { get; set; }
            [Field(NotFieldSql = true)]
            public string JustContigencia { get; set; }
        #endregion

        #region Metodos

        /// <summary>
        /// Returns one more than the highest numeric NumNF the company has in NFSaidaCab, as text.
        /// </summary>
        public static string ProxNumNF(int codEmpresa)
        {
            // COALESCE makes a company with no invoices yield 0 + 1, so its first number is "1".
            // NumNF is cast to numeric, so "10" sorts above "9".
            long retorno = Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(CAST(NUMNF as numeric)),0)+1 from NFSaidaCab Where CodEmpresa =" + codEmpresa)));
            // Numbers wrap back to 1 past nine digits: a current maximum of 999999999 gives
            // 1000000000, which is reset to 1.
            if (retorno > 999999999) retorno = 1;
            return retorno.ToString();
        }

        /// <summary>
        /// Returns the highest numeric SerieNF for the company, or "0" when it has no rows, with no
        /// increment.
        /// </summary>
        public static string SerieNota(int codEmpresa)
        {
            return Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(CAST(SerieNF as numeric)),0) from NFSaidaCab Where CodEmpresa =" + codEmpresa))).ToString();
        }

        #endregion


    }
}
