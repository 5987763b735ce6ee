/*
 * Receipt info made of the nRec and tMed strings.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class infRec
    {
        public string nRec { get; set; }
        public string tMed { get; set; }
    }
}
