/*
 * Holds the M990 record; QTD_LIN_M is a string, so the caller converts the line count to text.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM990
    {
        #region Propiedades

        public String REG
        {
            get { return "M990"; }
        }

        public string QTD_LIN_M { get; set; }
        
        #endregion
    }
}
