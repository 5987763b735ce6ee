/*
 * Two strings, UFEmbarq and xLocEmbarq, serialized as child elements.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class exporta
    {
        public string UFEmbarq { get; set; }
        public string xLocEmbarq { get; set; }
    }
}
