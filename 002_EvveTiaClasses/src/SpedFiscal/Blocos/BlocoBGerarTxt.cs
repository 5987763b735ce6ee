/*
 * Builds the first and last pipe-delimited lines of block B and keeps per-instance line counts.
 * GerarRegB001 always writes its indicator field as "1". GerarRegB990 writes the running block
 * total, so call it after every other block B line.
 */
using EvveTia.Classes.SpedFiscal.Registros.BlocoK;
using System;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoBGerarTxt
    {
        /// <summary>
        /// Running total of block B lines written by this instance. Nothing resets it, so a reused
        /// instance keeps adding to the old count.
        /// </summary>
        private long contadorBlocoB = 0;
        public long ContadorBlocoB { get { return contadorBlocoB; } }

        private long contadorRegB001 = 0;
        public long ContadorRegistroB001 { get { return contadorRegB001; } }

        private long contadorRegB990 = 0;
        public long ContadorRegistroB990 { get { return contadorRegB990; } }

        public StringBuilder GerarRegB001()
        {
            StringBuilder textoB001 = new StringBuilder();
            RegB001 part = new RegB001();

            part.IND_DAD = "1";

            textoB001.Append("|" + part.REG.Trim() + "|");
            textoB001.Append(part.IND_DAD.Trim() + "|");

            contadorBlocoB++;
            contadorRegB001++;

            return textoB001;
        }//fim do RegB001

        public StringBuilder GerarRegB990()
        {
            // This runs before the total is read so the closing line counts itself: after one
            // GerarRegB001 call, QTD_LIN_B becomes "2".
            contadorBlocoB++;

            StringBuilder textoB990 = new StringBuilder();
            RegB990 part = new RegB990();

            part.QTD_LIN_B = contadorBlocoB.ToString();

            textoB990.Append("|" + part.REG.Trim() + "|");
            textoB990.Append(part.QTD_LIN_B.Trim() + "|");

            contadorRegB990++;

            return textoB990;
        }//fim do RegB990
    }
}
