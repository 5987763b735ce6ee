/*
 * Builds the lines of block 9: an opening 9001 line, one 9900 line per record type with a count
 * the caller supplies, and a closing 9990 line whose count comes from this class's own block
 * counter. Each method increments that counter and its own per-record counter. GerarReg9990 reads
 * the counter, so it belongs after all 9001 and 9900 lines.
 */
using System;
using System.Linq;
using EvveTia.Classes.Config;
using System.Text;

using EvveTia.Classes.SpedContrib.Registros.Bloco9;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class Bloco9GerarTxt
    {
        #region Propriedades

        private long contadorBloco9 = 0;
        public long ContadorBloco9
        {
            get
            {
                return contadorBloco9;
            }
        }

        private long contadorReg9001 = 0;
        public long ContadorRegistro9001
        {
            get { return contadorReg9001; }
        }
        private long contadorReg9900 = 0;
        public long ContadorRegistro9900
        {
            get { return contadorReg9900; }
        }

        private long contadorReg9990 = 0;
        public long ContadorRegistro9990
        {
            get { return contadorReg9990; }
        }

        #endregion

        #region Métodos

        /// <summary>
        /// IND_MOV is always the literal "0".
        /// </summary>
        public StringBuilder GerarReg9001()
        {
            StringBuilder str = new StringBuilder();
            Reg9001 reg9001 = new Reg9001
            {
                IND_MOV = "0"
            };

            str.Append("|" + reg9001.REG.Trim() + "|");
            str.Append($"{reg9001.IND_MOV.Trim()}|");
            contadorBloco9++;
            contadorReg9001++;

            return str;
        }

        /// <summary>
        /// The record name and its count are written as given; nothing here checks them against
        /// other blocks' counters.
        /// </summary>
        public StringBuilder GerarReg9900(string registro, long totalRegistros)
        {
            StringBuilder str = new StringBuilder();
            Reg9900 reg9900 = new Reg9900
            {
                REG_BLC = registro,
                QTD_REG_BLC = totalRegistros.ToString()
            };

            str.Append("|" + reg9900.REG.Trim() + "|");
            str.Append($"{reg9900.REG_BLC.Trim()}|");
            str.Append($"{reg9900.QTD_REG_BLC.Trim()}|");
            contadorBloco9++;
            contadorReg9900++;

            return str;
        }

        /// <summary>
        /// GerarReg 9990
        /// </summary>
        public StringBuilder GerarReg9990()
        {
            // The counter is raised twice before it is read, so QTD_LIN_9 counts this line and one
            // more line beyond it; after 9001 and three 9900 lines (4), it reports 6.
            contadorBloco9++;
            contadorBloco9++;
            StringBuilder str = new StringBuilder();
            Reg9990 reg9990 = new Reg9990
            {
                QTD_LIN_9 = contadorBloco9.ToString()
            };

            str.Append("|" + reg9990.REG.Trim() + "|");
            str.Append(reg9990.QTD_LIN_9.Trim() + "|");
            contadorReg9990++;

            return str;
        }

        #endregion
    }
}
