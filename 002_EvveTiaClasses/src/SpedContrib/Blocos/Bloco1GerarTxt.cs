/*
 * Builds the lines of block 1 of the same pipe-delimited file: an opening 1001 line with a
 * movement indicator from the caller, 1100 and 1500 lines that carry a prior-period credit
 * forward, and a closing 1990 line with the block's line count. Each method increments the shared
 * contadorBloco1 and its own per-record counter. GerarReg1990 writes that shared count, so it
 * belongs after the block's other lines. The counters are never reset.
 */
using System;
using System.Linq;
using EvveTia.Classes.Config;
using System.Text;

using EvveTia.Classes.SpedContrib.Registros.Bloco1;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class Bloco1GerarTxt
    {
        #region Propriedades

        /// <summary>
        /// Line count for the whole block, incremented by every Gerar method; GerarReg1990 reports
        /// it.
        /// </summary>
        private long contadorBloco1 = 0;
        public long ContadorBloco1
        {
            get
            {
                return contadorBloco1;
            }
        }

        private long contadorReg1001 = 0;
        public long ContadorRegistro1001
        {
            get { return contadorReg1001; }
        }

        private long contadorReg1100 = 0;
        public long ContadorRegistro1100
        {
            get { return contadorReg1100; }
        }
        private long contadorReg1500 = 0;
        public long ContadorRegistro1500
        {
            get { return contadorReg1500; }
        }

        private long contadorReg1990 = 0;
        public long ContadorRegistro1990
        {
            get { return contadorReg1990; }
        }

        #endregion

        #region Métodos

        /// <summary>
        /// IND_MOV is written as passed in and trimmed, so a null argument throws.
        /// </summary>
        public StringBuilder GerarReg1001(string IndicadorMovimento)
        {
            StringBuilder str = new StringBuilder();
            Reg1001 reg1001 = new Reg1001
            {
                IND_MOV = IndicadorMovimento
            };

            str.Append(string.Format("|{0}|", reg1001.REG.Trim()));
            str.Append($"{reg1001.IND_MOV.Trim()}|");
            contadorBloco1++;
            contadorReg1001++;

            return str;
        }

        public StringBuilder GerarReg1100(string periodoApuracao, decimal valorCreditoPisPeriodoAnterior, decimal totalDebitoPis)
        {
            // The carried credit is capped at the period's debit: a credit of 150.00 against a
            // debit of 100.00 is written as 100,00, while a credit of 80.00 against 100.00 stays
            // 80,00.
            if (valorCreditoPisPeriodoAnterior > totalDebitoPis)
            {
                valorCreditoPisPeriodoAnterior = totalDebitoPis;
            }

            StringBuilder str = new StringBuilder();
            // The capped credit fills VL_CRED_APU, VL_TOT_CRED_APU, SD_CRED_DISP_EFD and
            // VL_CRED_DESC_EFD, so everything available is shown as used and SLD_CRED_FIM is
            // always zero. VL_CRED_PER_PA_ANT and VL_CRED_DCOMP_PA_ANT are empty fields, not 0,00.
            // ORIG_CRED and COD_CRED are fixed literals.
            Reg1100 reg1100 = new Reg1100
            {               
                PER_APU_CRED = periodoApuracao,
                ORIG_CRED = "01",
                CNPJ_SUC = "",
                COD_CRED = "101",
                VL_CRED_APU = valorCreditoPisPeriodoAnterior.ToString("0.00"),
                VL_CRED_EXT_APU = "0,00",
                VL_TOT_CRED_APU = valorCreditoPisPeriodoAnterior.ToString("0.00"),
                VL_CRED_DESC_PA_ANT = "0,00",
                VL_CRED_PER_PA_ANT = "",
                VL_CRED_DCOMP_PA_ANT = "",
                SD_CRED_DISP_EFD = valorCreditoPisPeriodoAnterior.ToString("0.00"),
                VL_CRED_DESC_EFD = valorCreditoPisPeriodoAnterior.ToString("0.00"),
                VL_CRED_PER_EFD = "0,00",
                VL_CRED_DCOMP_EFD = "0,00",
                VL_CRED_TRANS = "0,00",
                VL_CRED_OUT = "0,00",
                SLD_CRED_FIM = "0,00"
            };

            // Seventeen fields follow the REG column, in this order.
            str.Append("|" + reg1100.REG.Trim() + "|");
            str.Append($"{reg1100.PER_APU_CRED.Trim()}|");
            str.Append($"{reg1100.ORIG_CRED.Trim()}|");
            str.Append($"{reg1100.CNPJ_SUC.Trim()}|");
            str.Append($"{reg1100.COD_CRED.Trim()}|");
            str.Append($"{reg1100.VL_CRED_APU.Trim()}|");
            str.Append($"{reg1100.VL_CRED_EXT_APU.Trim()}|");
            str.Append($"{reg1100.VL_TOT_CRED_APU.Trim()}|");
            str.Append($"{reg1100.VL_CRED_DESC_PA_ANT.Trim()}|");
            str.Append($"{reg1100.VL_CRED_PER_PA_ANT.Trim()}|");
            str.Append($"{reg1100.VL_CRED_DCOMP_PA_ANT.Trim()}|");
            str.Append($"{reg1100.SD_CRED_DISP_EFD.Trim()}|");
            str.Append($"{reg1100.VL_CRED_DESC_EFD.Trim()}|");
            str.Append($"{reg1100.VL_CRED_PER_EFD.Trim()}|");
            str.Append($"{reg1100.VL_CRED_DCOMP_EFD.Trim()}|");
            str.Append($"{reg1100.VL_CRED_TRANS.Trim()}|");
            str.Append($"{reg1100.VL_CRED_OUT.Trim()}|");
            str.Append($"{reg1100.SLD_CRED_FIM.Trim()}|");

            contadorBloco1++;
            contadorReg1100++;

            return str;
        }

        /// <summary>
        /// Same layout and rules as GerarReg1100, applied to the COFINS arguments and counted under
        /// contadorReg1500.
        /// </summary>
        public StringBuilder GerarReg1500(string periodoApuracao, decimal valorCreditoCofinsPeriodoAnterior, decimal totalDebitoCofins)
        {
            // Same cap as in GerarReg1100: a credit larger than totalDebitoCofins is cut down to
            // it.
            if (valorCreditoCofinsPeriodoAnterior > totalDebitoCofins)
            {
                valorCreditoCofinsPeriodoAnterior = totalDebitoCofins;
            }

            StringBuilder str = new StringBuilder();
            Reg1500 reg1500 = new Reg1500
            {
                PER_APU_CRED = periodoApuracao,
                ORIG_CRED = "01",
                CNPJ_SUC = "",
                COD_CRED = "101",
                VL_CRED_APU = valorCreditoCofinsPeriodoAnterior.ToString("0.00"),
                VL_CRED_EXT_APU = "0,00",
                VL_TOT_CRED_APU = valorCreditoCofinsPeriodoAnterior.ToString("0.00"),
                VL_CRED_DESC_PA_ANT = "0,00",
                VL_CRED_PER_PA_ANT = "",
                VL_CRED_DCOMP_PA_ANT = "",
                SD_CRED_DISP_EFD = valorCreditoCofinsPeriodoAnterior.ToString("0.00"),
                VL_CRED_DESC_EFD = valorCreditoCofinsPeriodoAnterior.ToString("0.00"),
                VL_CRED_PER_EFD = "0,00",
                VL_CRED_DCOMP_EFD = "0,00",
                VL_CRED_TRANS = "0,00",
                VL_CRED_OUT = "0,00",
                SLD_CRED_FIM = "0,00"
            };

            str.Append("|" + reg1500.REG.Trim() + "|");
            str.Append($"{reg1500.PER_APU_CRED.Trim()}|");
            str.Append($"{reg1500.ORIG_CRED.Trim()}|");
            str.Append($"{reg1500.CNPJ_SUC.Trim()}|");
            str.Append($"{reg1500.COD_CRED.Trim()}|");
            str.Append($"{reg1500.VL_CRED_APU.Trim()}|");
            str.Append($"{reg1500.VL_CRED_EXT_APU.Trim()}|");
            str.Append($"{reg1500.VL_TOT_CRED_APU.Trim()}|");
            str.Append($"{reg1500.VL_CRED_DESC_PA_ANT.Trim()}|");
            str.Append($"{reg1500.VL_CRED_PER_PA_ANT.Trim()}|");
            str.Append($"{reg1500.VL_CRED_DCOMP_PA_ANT.Trim()}|");
            str.Append($"{reg1500.SD_CRED_DISP_EFD.Trim()}|");
            str.Append($"{reg1500.VL_CRED_DESC_EFD.Trim()}|");
            str.Append($"{reg1500.VL_CRED_PER_EFD.Trim()}|");
            str.Append($"{reg1500.VL_CRED_DCOMP_EFD.Trim()}|");
            str.Append($"{reg1500.VL_CRED_TRANS.Trim()}|");
            str.Append($"{reg1500.VL_CRED_OUT.Trim()}|");
            str.Append($"{reg1500.SLD_CRED_FIM.Trim()}|");

            contadorBloco1++;
            contadorReg1500++;

            return str;
        }

        /// <summary>
        /// GerarReg 1990
        /// </summary>
        public StringBuilder GerarReg1990()
        {
            // Incremented before it is read, so the line count includes this line; after 1001,
            // 1100 and 1500 it reports 4.
            contadorBloco1++;

            StringBuilder str = new StringBuilder();
            Reg1990 reg1990 = new Reg1990
            {
                QTD_LIN_1 = contadorBloco1.ToString()
            };

            str.Append("|" + reg1990.REG.Trim() + "|");
            str.Append(reg1990.QTD_LIN_1 + "|");
            contadorReg1990++;

            return str;
        }

        #endregion
    }
}
