/*
 * Collects invoice-level totals for serialization. Most amounts are plain decimals that are always
 * written. vICMSDeson and vTotTrib are the exceptions: each is governed by a ShouldSerialize
 * method that XmlSerializer calls before writing the element.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMSTot
    {
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vBC { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vICMS { get; set; }
        /// <summary>
        /// Nullable, so it is written only once assigned; a set value of 0 is still written.
        /// </summary>
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal? vICMSDeson { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vBCST { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vST { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vProd { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vFrete { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vSeg { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vDesc { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vII { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vIPI { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vPIS { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vCOFINS { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vOutro { get; set; }
        [XmlElement(DataType = "decimal", IsNullable = false)]
        public decimal vNF { get; set; }
        /// <summary>
        /// Unlike its neighbours, this has no XmlElement decimal typing. Whether it is output
        /// depends on ShouldSerializevTotTrib.
        /// </summary>
        public decimal vTotTrib { get; set; }

        public bool ShouldSerializevICMSDeson()
        {
            return vICMSDeson.HasValue;
        }

        /// <summary>
        /// Zero means absent here: 0 or 0.00 omits the element, while 15.30 writes it. Unlike
        /// vICMSDeson, there is no way to emit an explicit 0.
        /// </summary>
        public bool ShouldSerializevTotTrib()
        {
            return this.vTotTrib != 0;
        }
    }
}
