/*
 * Builds the pipe-delimited lines of block 9: the opening 9001 line, one 9900 summary line per
 * call, and the closing 9990 total. Each method adds to the block counter and its own register
 * counter. 9990 writes the block counter as its total, so all 9001 and 9900 calls must come before
 * it on the same instance.
 */
using EvveTia.Classes.SpedFiscal.Registros.Bloco9;
using System;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class Bloco9GerarTxt
    {
        #region Campos do Bloco 9
        private long contadorBloco9 = 0;
        long contadorReg9001 = 0;
        long contadorReg9900 = 0;
        long contadorReg9990 = 0;


        public long ContadorBloco9 { get => contadorBloco9; }
        public long ContadorRegistro9001 { get => contadorReg9001; }
        public long ContadorRegistro9900 { get => contadorReg9900; }
        public long ContadorRegistro9990 { get => contadorReg9990; }

        #endregion

        /// <summary>
        /// IND_MOV is fixed to 0, and one block 9 line is counted.
        /// </summary>
        public StringBuilder GerarReg9001()
        {
            StringBuilder retorno = new StringBuilder();
            Reg9001 reg9001 = new Reg9001();
            //Definindo resultado 0
            reg9001.IND_MOV = "0";

            retorno.Append("|" + reg9001.REG.Trim() + "|");
            retorno.Append(reg9001.IND_MOV.Trim() + "|");

            contadorBloco9++;
            contadorReg9001++;
            return retorno;
        }
        /// <summary>
        /// Writes a register code and the count supplied by the caller. registro is trimmed before
        /// writing, so a null value throws. Each call counts one block 9 line.
        /// </summary>
        public StringBuilder GerarReg9900(string registro, long totalRegistros)
        {
            StringBuilder retorno = new StringBuilder();
            Reg9900 reg9900 = new Reg9900();
            reg9900.REG_BLC = registro;
            reg9900.QTD_REG_BLC = totalRegistros.ToString();

            retorno.Append("|" + reg9900.REG.Trim() + "|");
            retorno.Append(reg9900.REG_BLC.Trim() + "|");
            retorno.Append(reg9900.QTD_REG_BLC.Trim() + "|");

            contadorBloco9++;
            contadorReg9900++;
            return retorno;
        }

        /// <summary>
        /// Este registro deve ser gerado antes do 9999.
        /// </summary>
        /// <returns></returns>
        public StringBuilder GerarReg9990()
        {
            // Two increments happen before writing, so QTD_LIN_9 equals the block 9 lines already
            // generated plus two. Example: one 9001 and three 9900 calls leave the counter at 4,
            // so 6 is written.
            contadorBloco9++;
            contadorBloco9++;

            StringBuilder retorno = new StringBuilder();
            Reg9990 reg9990 = new Reg9990();

            reg9990.QTD_LIN_9 = contadorBloco9.ToString(); //criar contador ao buscar os registros

            retorno.Append("|" + reg9990.REG.Trim() + "|");
            retorno.Append(reg9990.QTD_LIN_9.Trim() + "|");

            contadorReg9990++;
            return retorno;
        }
    }
}
