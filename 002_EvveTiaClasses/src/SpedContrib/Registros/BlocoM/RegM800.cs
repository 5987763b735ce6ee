/*
 * Holds one M800 record as strings; the total and the account code are set already formatted.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM800
    {
        #region Propiedades

        /// <summary>
        /// REG always returns 'M800' and cannot be set.
        /// </summary>
        public String REG
        {
            get { return "M800"; }
        }
        
        public string CST_COFINS { get; set; }

        public string VL_TOT_REC { get; set; }

        public string COD_CTA { get; set; }

        public string DESC_COMPL { get; set; }
        #endregion
    }
}
