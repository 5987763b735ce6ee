/*
 * Holds one M810 record; each field is a string that callers set already formatted.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM810
    {
        #region Propiedades

        /// <summary>
        /// REG always returns 'M810'.
        /// </summary>
        public String REG
        {
            get { return "M810"; }
        }

        public string NAT_REC { get; set; }

        public string VL_REC { get; set; }

        public string COD_CTA { get; set; }
        
        public string DESC_COMPL { get; set; }
        #endregion
    }
}
