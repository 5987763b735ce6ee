/*
 * Same xCampo and xTexto pair as obsCont, kept as a separate type.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class obsFisco
    {
        public string xCampo { get; set; }

        public string xTexto { get; set; }
    }
}
