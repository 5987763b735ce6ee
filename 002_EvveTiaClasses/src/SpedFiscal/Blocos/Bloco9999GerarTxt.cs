/*
 * Writes the closing 9999 line as |9999|n|, where n is whatever total line count the caller passes
 * in.
 */
using System;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class Bloco9999GerarTxt
    {
        public static StringBuilder GerarReg(long totalRegistros)
        {
            StringBuilder retorno = new StringBuilder();
            retorno.Append("|9999|");
            retorno.Append(totalRegistros.ToString().Trim() + "|");

            return retorno;
        }
    }
}
