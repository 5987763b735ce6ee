/*
 * Builds the pipe-delimited text lines of block 1 of a SPED Fiscal file: the opening 1001 line,
 * the 1010 indicator line and the closing 1990 line. Each Gerar method fills a register object,
 * joins its fields between '|' separators and adds one to the block counter and to that register's
 * counter, which callers read through the properties. 1990 writes the block counter as its total,
 * so it must be called last, after all other block 1 lines on the same instance.
 */
using EvveTia.Classes.SpedFiscal.Registros.Bloco1;
using System;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class Bloco1GerarTxt
    {

        #region Campos do Bloco 1
        /// <summary>
        /// Block-wide line counter shared by all Gerar methods and written into the 1990 line as
        /// the block total.
        /// </summary>
        private long contadorBloco1 = 0;
        long contadorReg1001 = 0;
        long contadorReg1010 = 0;
        long contadorReg1600 = 0;
        long contadorReg1700 = 0;
        long contadorReg1710 = 0;
        long contadorReg1990 = 0;

        public long ContadorBloco1 { get => contadorBloco1; }
        public long ContadorRegistro1001 { get => contadorReg1001; }
        public long ContadorRegistro1010 { get => contadorReg1010; }
        public long ContadorRegistro1600 { get => contadorReg1600; }
        public long ContadorRegistro1990 { get => contadorReg1990; }

        #endregion

        /// <summary>
        /// The movement indicator is fixed to 0, so the output is the register code followed by 0,
        /// and one block 1 line is counted.
        /// </summary>
        public StringBuilder GerarReg1001()
        {
            StringBuilder retorno = new StringBuilder();
            Reg1001 reg1001 = new Reg1001();
            //Definindo resultado 0
            reg1001.IND_MOV = "0";

            retorno.Append("|" + reg1001.REG.Trim() + "|");
            retorno.Append(reg1001.IND_MOV.Trim() + "|");

            contadorBloco1++;
            contadorReg1001++;
            return retorno;
        }
        public StringBuilder GerarReg1010(int countVendasCartao, bool la)
        {
            StringBuilder retorno = new StringBuilder();
            Reg1010 reg1010 = new Reg1010();

            reg1010.IND_EXP = "N";
            reg1010.IND_CCRF = "N";
            reg1010.IND_COMB = "N";
            reg1010.IND_USINA = "N";
            reg1010.IND_VA = "N";
            reg1010.IND_EE = "N";
            // The card indicator is N only when countVendasCartao is exactly 0; any other value,
            // negative included, gives S.
            reg1010.IND_CART = countVendasCartao == 0 ? "N" : "S";
            reg1010.IND_FORM = "N";
            reg1010.IND_AER = "N";

            retorno.Append("|" + reg1010.REG.Trim() + "|");
            retorno.Append(reg1010.IND_EXP.Trim() + "|");
            retorno.Append(reg1010.IND_CCRF.Trim() + "|");
            retorno.Append(reg1010.IND_COMB.Trim() + "|");
            retorno.Append(reg1010.IND_USINA.Trim() + "|");
            retorno.Append(reg1010.IND_VA.Trim() + "|");
            retorno.Append(reg1010.IND_EE.Trim() + "|");
            retorno.Append(reg1010.IND_CART.Trim() + "|");
            retorno.Append(reg1010.IND_FORM.Trim() + "|");
            retorno.Append(reg1010.IND_AER.Trim() + "|");

            // When la is false, the three GIAF indicators are appended and the line carries 14
            // fields including REG; when la is true they are left out and the line has 11.
            if (!la)
            {
                reg1010.IND_GIAF1 = "N";
                reg1010.IND_GIAF3 = "N";
                reg1010.IND_GIAF4 = "N";

                retorno.Append(reg1010.IND_GIAF1.Trim() + "|");
                retorno.Append(reg1010.IND_GIAF3.Trim() + "|");
                retorno.Append(reg1010.IND_GIAF4.Trim() + "|");
            }

            //Restituiçao de resssarcimento de gias ou comp.do icms
            reg1010.IND_REST_RESSARC_COMPL_ICMS = "N";

            retorno.Append(reg1010.IND_REST_RESSARC_COMPL_ICMS.Trim() + "|");


            contadorBloco1++;
            contadorReg1010++;
            return retorno;
        }
        public StringBuilder GerarReg1990()
        {
            // The counter is raised before it is written so QTD_LIN_1 includes the 1990 line
            // itself: after one 1001 and one 1010 call it goes from 2 to 3, and 3 is written.
            contadorBloco1++;
            StringBuilder retorno = new StringBuilder();
            Reg1990 reg1990 = new Reg1990();
            reg1990.QTD_LIN_1 = contadorBloco1.ToString(); //criar contador ao buscar os registros

            retorno.Append("|" + reg1990.REG.Trim() + "|");
            retorno.Append(reg1990.QTD_LIN_1.Trim() + "|");

            contadorReg1990++;
            return retorno;
        }
    }
}
