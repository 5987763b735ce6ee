/*
 * IPITrib group: vBC, pIPI and vIPI are always serialized, while qUnid and vUnid appear only when
 * set.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class IPITrib
    {
        public string CST { get; set; }
        [XmlElement]
        public decimal vBC { get; set; }
        /// <summary>
        /// Nullable so the unit-based pair can be left out. ShouldSerializeqUnid and
        /// ShouldSerializevUnid check HasValue.
        /// </summary>
        public decimal? qUnid { get; set; }
        public decimal? vUnid { get; set; }
        [XmlElement]
        public decimal pIPI { get; set; }
        [XmlElement]
        public decimal vIPI { get; set; }

        public bool ShouldSerializeqUnid()
        {
            return qUnid.HasValue;
        }

        public bool ShouldSerializevUnid()
        {
            return vUnid.HasValue;
        }

    }
}
