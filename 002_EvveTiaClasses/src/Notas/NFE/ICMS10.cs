using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    /// <summary>
    /// ICMS group with a substitution part: own tax first, then the ST base, rate and value.
    /// </summary>
    [Serializable]
    public class ICMS10
    {
        public string orig { get; set; }
        public string CST { get; set; }
        public string modBC { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vBC { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal pICMS { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vICMS { get; set; }
        /// <summary>
        /// The ST base mode comes before the ST margin and reduction percentages. That order
        /// matches the element order below.
        /// </summary>
        public string modBCST { get; set; }
        // percentual de margem de valor adicionado ICMS ST 
        public string pMVAST { get; set; }
        // percentual de redução de BC do ICMS ST
        public string pRedBCST { get; set; }
        // valor da BC do ICMS ST
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vBCST { get; set; }
        // alíquota do imposto do ICMS ST 
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal pICMSST { get; set; }
        // valor do ICMS ST
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vICMSST { get; set; }
    }
}
