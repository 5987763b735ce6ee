/*
 * Builds the single closing line |9999|n| from a total the caller passes in; the method is static
 * and keeps no counters of its own.
 */
using System;
using System.Linq;
using EvveTia.Classes.Config;
using System.Text;

using EvveTia.Classes.SpedContrib.Registros.Bloco9;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class Bloco9999GerarTxt
    {
        #region Métodos

        public static StringBuilder GerarReg(long totalRegistros)
        {
            StringBuilder str = new StringBuilder();
            str.Append("|9999|");
            str.Append(totalRegistros.ToString().Trim() + "|");

            return str;
        }

        #endregion
    }
}
