/*
 * Observation pair of xCampo and xTexto strings.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class obsCont
    {
        public string xCampo { get; set; }

        public string xTexto { get; set; }
    }
}
