/*
 * Holds one M630 record; all fields are strings that callers fill already formatted.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM630
    {
        #region Propiedades

        /// <summary>
        /// REG always returns 'M630' and has no setter.
        /// </summary>
        public String REG
        {
            get { return "M630"; }
        }

        public string CNPJ { get; set; }

        public string VL_VEND { get; set; }

        public string VL_NAO_RECEB { get; set; }

        public string VL_CONT_DIF { get; set; }

        public string VL_CRED_DIF { get; set; }

        public string COD_CRED { get; set; }

        #endregion
    }
}
