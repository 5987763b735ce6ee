/*
 * Two plain decimal amounts that are always serialized and default to 0.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMSInter
    {
        public decimal vBCICMSSTDest { get; set; }
        public decimal vICMSSTDest { get; set; }
    }
}
