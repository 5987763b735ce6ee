/*
 * Holds one ICMS00 group for XML serialization. vBC and pICMS use XmlElement decimal typing and
 * are always written, as 0 when unset. vICMS instead carries a "0.00" formatter attribute.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMS00
    {
        public string orig { get; set; }
        public string CST { get; set; }
        public string modBC { get; set; }
        [XmlElement(Type = typeof(decimal), IsNullable = false, DataType = "decimal")]
        public decimal vBC { get; set; }
        [XmlElement(Type = typeof(decimal), IsNullable = false, DataType = "decimal")]
        public decimal pICMS { get; set; }
        [DecimalFormatter("0.00")]
        public decimal vICMS { get; set; }
    }
}
