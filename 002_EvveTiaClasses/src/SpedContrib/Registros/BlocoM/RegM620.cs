/*
 * Holds one M620 record; every field, including the value and the date, is a plain string.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM620
    {
        #region Propiedades

        public String REG
        {
            get { return "M620"; }
        }

        public string IND_AJ { get; set; }
      
        public string VL_AJ { get; set; }

        public string COD_AJ { get; set; }

        public string NUM_DOC { get; set; }

        public string DESCR_AJ { get; set; }

        /// <summary>
        /// DT_REF is a string, so any date formatting happens before it is assigned.
        /// </summary>
        public string DT_REF { get; set; }
        #endregion
    }
}
