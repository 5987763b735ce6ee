/*
 * Models the ICMSSN900 group for XML output. Members that must always appear are plain decimals,
 * written as 0 when unassigned. The six optional ones are nullable and each is paired with a
 * ShouldSerialize method, so XmlSerializer writes them only when they hold a value.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMSSN900
    {
        public string orig { get; set; }
        public string CSOSN { get; set; }
        public string modBC { get; set; }
        public decimal vBC { get; set; }
        /// <summary>
        /// Optional: omitted from the XML while null (see ShouldSerializepRedBC).
        /// </summary>
        public decimal? pRedBC { get; set; }
        public decimal pICMS { get; set; }
        public decimal vICMS { get; set; }
        public string modBCST { get; set; }
        public decimal? pMVAST { get; set; }
        public decimal? pRedBCST { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? pICMSST { get; set; }
        public decimal? vICMSST { get; set; }
        /// <summary>
        /// pCredSN and vCredICMSSN are never skipped, even at 0.
        /// </summary>
        public decimal pCredSN { get; set; }
        public decimal vCredICMSSN { get; set; }

        public bool ShouldSerializepRedBC()
        {
            return pRedBC.HasValue;
        }

        public bool ShouldSerializepMVAST()
        {
            return pMVAST.HasValue;
        }

        public bool ShouldSerializepRedBCST()
        {
            return pRedBCST.HasValue;
        }

        public bool ShouldSerializevBCST()
        {
            return vBCST.HasValue;
        }

        public bool ShouldSerializepICMSST()
        {
            return pICMSST.HasValue;
        }

        public bool ShouldSerializevICMSST()
        {
            return vICMSST.HasValue;
        }

    }
}
