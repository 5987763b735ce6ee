/*
 * Carries an ICMS20 group for XML serialization. All four decimals, pRedBC through vICMS, are
 * non-nullable and marked non-nillable, so each is always written, as 0 when never assigned.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMS20
    {
        public string orig { get; set; }
        public string CST { get; set; }
        public string modBC { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal pRedBC { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vBC { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal pICMS { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vICMS { get; set; }
    }
}
