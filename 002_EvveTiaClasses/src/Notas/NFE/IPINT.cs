/*
 * IPINT group carrying only the CST string.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class IPINT
    {
        public string CST { get; set; }
    }
}
