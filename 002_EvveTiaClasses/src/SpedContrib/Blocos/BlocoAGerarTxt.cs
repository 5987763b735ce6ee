/*
 * Builds only the opening A001 line, with a fixed indicator of "1", and the closing A990 line of
 * block A. Both increment contadorBlocoA, and A990 reports it after adding its own line. Calling
 * A001 and then A990 gives a count of 2.
 */
using System;
using System.Linq;
using EvveTia.Classes.Config;
using System.Text;

using EvveTia.Classes.SpedContrib.Registros.BlocoA;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class BlocoAGerarTxt
    {
        #region Propriedades

        private long contadorBlocoA = 0;
        public long ContadorBlocoA
        {
            get
            {
                return contadorBlocoA;
            }
        }

        private long contadorRegA001 = 0;
        public long ContadorRegistroA001
        {
            get { return contadorRegA001; }
        }

        private long contadorRegA990 = 0;
        public long ContadorRegistroA990
        {
            get { return contadorRegA990; }
        }

        #endregion

        #region Métodos

        public StringBuilder GerarRegA001()
        {
            StringBuilder str = new StringBuilder();
            RegA001 regA001 = new RegA001
            {
                IND_MOV = "1"
            };

            str.Append(string.Format("|{0}|", regA001.REG.Trim()));
            str.Append($"{regA001.IND_MOV.Trim()}|");
            contadorBlocoA++;
            contadorRegA001++;

            return str;
        }

        /// <summary>
        /// GerarReg A990
        /// </summary>
        public StringBuilder GerarRegA990()
        {
            // Incremented before it is read, so the reported count includes this closing line.
            contadorBlocoA++;

            StringBuilder str = new StringBuilder();
            RegA990 regA990 = new RegA990()
            {
                QTD_LIN_A = contadorBlocoA.ToString()
            };

            str.Append("|" + regA990.REG.Trim() + "|");
            str.Append(regA990.QTD_LIN_A + "|");
            contadorRegA990++;

            return str;
        }

        #endregion
    }
}
