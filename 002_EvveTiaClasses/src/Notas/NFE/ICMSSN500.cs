/*
 * ICMSSN500 group. vBCSTRet and vICMSSTRet are non-nullable, so both are always emitted, as 0 if
 * unset.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMSSN500
    {
        public string orig { get; set; }

        public string CSOSN { get; set; }

        public decimal vBCSTRet { get; set; }

        public decimal vICMSSTRet { get; set; }
    }
}
