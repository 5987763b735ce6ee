/*
 * Holds one item line of a fiscal coupon as plain settable properties. These cover the ICMS, PIS
 * and COFINS rates, bases and amounts, the coupon identifiers, the CFOP and the item quantities.
 * Nothing is computed or checked here, so every value is exactly what the code filling the object
 * assigned.
 */
using System;

namespace EvveTia.Classes.Cat52
{
    /// <summary>CAT-52 record E15 (item of a fiscal coupon).</summary>
    public class Cat52RegE15
    {
        public decimal AliquotaCofins { get; set; }
        public decimal AliquotaIcms { get; set; }
        public decimal AliquotaPis { get; set; }
        public string CFOP { get; set; }
        public string COO { get; set; }
        public long CodProduto { get; set; }
        public decimal CofinsBaseCalculo { get; set; }
        public string CstCofins { get; set; }
        public string CstIcms { get; set; }
        public string CstPis { get; set; }
        public DateTime DataEmissao { get; set; }
        public string EmbVendaTipo { get; set; }
        public string NumECF { get; set; }
        public string NumFabricante { get; set; }
        public decimal PisBaseCalculo { get; set; }
        /// <summary>
        /// Sold and cancelled quantities are kept apart, and the class never derives a net quantity
        /// from them.
        /// </summary>
        public decimal Quantidade { get; set; }
        public decimal QuantidadeCancelada { get; set; }
        public decimal ValorCofins { get; set; }
        public decimal ValorIcms { get; set; }
        public decimal ValorLiquido { get; set; }
        public decimal ValorPis { get; set; }
    }
}
