/*
 * Serializes an ICMS60 group whose four amounts are optional. Each nullable decimal has a matching
 * ShouldSerialize method that XmlSerializer consults, so its element appears only when a value was
 * set.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMS60
    {
        public string orig { get; set; }
        public string CST { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? vICMSST { get; set; }
        public decimal? vBCSTRet { get; set; }
        public decimal? vICMSSTRet { get; set; }

        /// <summary>
        /// Example: vBCST = 0 is still written; vBCST = null is left out.
        /// </summary>
        public bool ShouldSerializevBCST()
        {
            return vBCST.HasValue;
        }

        public bool ShouldSerializevICMSST()
        {
            return vICMSST.HasValue;
        }

        public bool ShouldSerializevBCSTRet()
        {
            return vBCSTRet.HasValue;
        }

        public bool ShouldSerializevICMSSTRet()
        {
            return vICMSSTRet.HasValue;
        }
    }
}
