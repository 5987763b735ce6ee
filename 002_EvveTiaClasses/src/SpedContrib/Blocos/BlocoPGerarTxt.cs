/*
 * Writes the lines of a pipe-delimited block P one register at a time. Each Gerar method fills a
 * register object, appends its code and fields as |REG|field|...| to a new StringBuilder, and
 * returns it without a line terminator. Each call also increments a block-wide counter and that
 * register's own counter, which the read-only properties expose. GerarRegP990 writes the block's
 * line total, so it must come last. The counters are never reset, so one instance serves one
 * block. Apart from P010's CNPJ and the dates and period given to P100 and P200, every written
 * value is a fixed literal or empty.
 */
using EvveTia.Classes.SpedContrib.Registros.BlocoP;
using System;
using System.Text;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class BlocoPGerarTxt
    {
        #region Atributos de Totalização de Registro

        /// <summary>
        /// Counts every line this instance writes, P990 included; it is the value P990 reports.
        /// </summary>
        private long contadorBlocoP = 0;
        private long contadorRegP001 = 0;
        private long contadorRegP010 = 0;
        private long contadorRegP100 = 0;
        private long contadorRegP110 = 0;
        private long contadorRegP199 = 0;
        private long contadorRegP200 = 0;
        private long contadorRegP210 = 0;
        private long contadorRegP990 = 0;

        public long ContadorBlocoP
        {
            get
            {
                return contadorBlocoP;
            }
        }
        public long ContadorRegP001
        {
            get
            {
                return contadorRegP001;
            }
        }
        public long ContadorRegP010
        {
            get
            {
                return contadorRegP010;
            }
        }
        public long ContadorRegP100
        {
            get
            {
                return contadorRegP100;
            }
        }
        public long ContadorRegP110
        {
            get
            {
                return contadorRegP110;
            }
        }
        public long ContadorRegP199
        {
            get
            {
                return contadorRegP199;
            }
        }

        public long ContadorRegP200
        {
            get
            {
                return contadorRegP200;
            }
        }
        public long ContadorRegP210
        {
            get
            {
                return contadorRegP210;
            }
        }
        public long ContadorRegP990
        {
            get
            {
                return contadorRegP990;
            }
        }
        #endregion

        #region Métodos

        #region RegistroP001

        /// <summary>
        /// Gera Registro P001.
        /// </summary>
        public StringBuilder GerarRegP001()
        {
            // Each Gerar method starts its own builder, so the caller joins the returned lines and
            // adds the separators.
            StringBuilder st = new StringBuilder();
            RegP001 regP001 = new RegP001();

            // IND_MOV is fixed at "0"; no argument changes it.
            regP001.IND_MOV = "0";

            st.Append("|" + regP001.REG.Trim() + "|");
            st.Append(regP001.IND_MOV.Trim() + "|");

            // Both counters rise once per call, so calling a Gerar method twice writes and counts
            // two lines.
            contadorBlocoP++;
            contadorRegP001++;

            return st;
        }

        #endregion RegistroP001

        #region RegistroP010

        /// <summary>
        /// Gera Registro RegistroP010.
        /// </summary>
        public StringBuilder GerarRegP010(string cnpjEmpresa)
        {
            StringBuilder st = new StringBuilder();
            RegP010 regP010 = new RegP010();

            // cnpjEmpresa must not be null, because the appends below call Trim on it. It is
            // written as passed, with only surrounding spaces removed.
            regP010.CNPJ = cnpjEmpresa;

            st.Append("|" + regP010.REG.Trim() + "|");
            st.Append(regP010.CNPJ.Trim() + "|");

            contadorBlocoP++;
            contadorRegP010++;

            return st;
        }

        #endregion RegistroP010

        #region RegistroP100

        /// <summary>
        /// Gera Registro RegistroP100.
        /// </summary>
        public StringBuilder GerarRegP100(DateTime dataInicial, DateTime dataFinal, decimal totalReceitaBruta, decimal valorPrevSocial)
        {
            StringBuilder st = new StringBuilder();
            RegP100 regP100 = new RegP100();

            // Dates are written as eight digits, day first with no separators: the 5th of March
            // becomes 0503 followed by the four-digit year.
            regP100.DT_INI = dataInicial.ToString("ddMMyyyy");
            regP100.DT_FIN = dataFinal.ToString("ddMMyyyy");
            // The amounts are fixed zero texts with a comma as decimal separator, and the rate is
            // fixed at "1,00".
            regP100.VL_REC_TOT_EST = "0,00";
            regP100.COD_ATIV_ECON = "99999999";
            regP100.VL_REC_ATIV_ESTAB = "0,00";
            regP100.VL_EXC = "0,00";
            regP100.VL_BC_CONT = "0,00";
            regP100.ALIQ_CONT = "1,00";
            regP100.VL_CONT_APU = "0,00";
            regP100.COD_CTA = "";
            regP100.INFO_COMPL = "";


            // Fields are appended in the register's column order, each followed by a pipe, so the
            // empty COD_CTA and INFO_COMPL appear as empty positions.
            st.Append("|" + regP100.REG.Trim() + "|");
            st.Append(regP100.DT_INI.Trim() + "|");
            st.Append(regP100.DT_FIN.Trim() + "|");
            st.Append(regP100.VL_REC_TOT_EST.Trim() + "|");
            st.Append(regP100.COD_ATIV_ECON.Trim() + "|");
            st.Append(regP100.VL_REC_ATIV_ESTAB.Trim() + "|");
            st.Append(regP100.VL_EXC.Trim() + "|");
            st.Append(regP100.VL_BC_CONT.Trim() + "|");
            st.Append(regP100.ALIQ_CONT.Trim() + "|");
            st.Append(regP100.VL_CONT_APU.Trim() + "|");
            st.Append(regP100.COD_CTA.Trim() + "|");
            st.Append(regP100.INFO_COMPL.Trim() + "|");

            contadorBlocoP++;
            contadorRegP100++;

            return st;
        }

        #endregion RegistroP100

        #region RegistroP110

        /// <summary>
        /// Gera Registro RegistroP110.
        /// </summary>
        public StringBuilder GerarRegP110()
        {
            StringBuilder st = new StringBuilder();
            RegP110 regP110 = new RegP110();

            // All four fields are empty, so the line is the register code followed by four empty
            // positions.
            regP110.NUM_CAMPO = "";
            regP110.COD_SOLDAREN = "";
            regP110.SOLDAREN_VALOR = "";
            regP110.INF_COMPL = "";

            st.Append("|" + regP110.REG.Trim() + "|");
            st.Append(regP110.NUM_CAMPO.Trim() + "|");
            st.Append(regP110.COD_SOLDAREN.Trim() + "|");
            st.Append(regP110.SOLDAREN_VALOR.Trim() + "|");
            st.Append(regP110.INF_COMPL.Trim() + "|");

            contadorBlocoP++;
            contadorRegP110++;

            return st;
        }

        #endregion RegistroP110

        #region RegistroP199

        /// <summary>
        /// Gera Registro RegistroP199.
        /// </summary>
        public StringBuilder GerarRegP199()
        {
            StringBuilder st = new StringBuilder();
            RegP199 regP199 = new RegP199();

            // Both fields are empty; the line carries only the register code and two empty
            // positions.
            regP199.NUM_PROC = "";
            regP199.IND_PROC = "";


            st.Append("|" + regP199.REG.Trim() + "|");
            st.Append(regP199.NUM_PROC.Trim() + "|");
            st.Append(regP199.IND_PROC.Trim() + "|");

            contadorBlocoP++;
            contadorRegP199++;

            return st;
        }

        #endregion RegistroP199

        #region RegistroP200

        /// <summary>
        /// Gera Registro RegistroP200.
        /// </summary>
        public StringBuilder GerarRegP200(string periodo, decimal totalReceitaBruta, decimal valorPrevSocial)
        {
            StringBuilder st = new StringBuilder();
            RegP200 regP200 = new RegP200();

            // periodo is written as passed after trimming, and must not be null.
            regP200.PER_REF = periodo;
            regP200.VL_TOT_CONT_APU = "0,00";
            regP200.VL_TOT_AJ_REDUC = "0,00";
            regP200.VL_TOT_AJ_ACRES = "0,00";
            regP200.VL_TOT_CONT_DEV = "0,00";
            // COD_REC is the fixed text "299101", and the totals are fixed zero texts.
            regP200.COD_REC = "299101";

            st.Append("|" + regP200.REG.Trim() + "|");
            st.Append(regP200.PER_REF.Trim() + "|");
            st.Append(regP200.VL_TOT_CONT_APU.Trim() + "|");
            st.Append(regP200.VL_TOT_AJ_REDUC.Trim() + "|");
            st.Append(regP200.VL_TOT_AJ_ACRES.Trim() + "|");
            st.Append(regP200.VL_TOT_CONT_DEV.Trim() + "|");
            st.Append(regP200.COD_REC.Trim() + "|");

            contadorBlocoP++;
            contadorRegP200++;

            return st;
        }

        #endregion RegistroP200

        #region RegistroP210

        /// <summary>
        /// Gera Registro RegistroP210.
        /// </summary>
        public StringBuilder GerarRegP210()
        {
            StringBuilder st = new StringBuilder();
            RegP210 regP210 = new RegP210();

            // Every adjustment field is empty, which gives the register code and six empty
            // positions.
            regP210.IND_AJ = "";
            regP210.VL_AJ = "";
            regP210.COD_AJ = "";
            regP210.NUM_DOC = "";
            regP210.DESCR_AJ = "";
            regP210.DT_REF = "";

            st.Append("|" + regP210.REG.Trim() + "|");
            st.Append(regP210.IND_AJ.Trim() + "|");
            st.Append(regP210.VL_AJ.Trim() + "|");
            st.Append(regP210.COD_AJ.Trim() + "|");
            st.Append(regP210.NUM_DOC.Trim() + "|");
            st.Append(regP210.DESCR_AJ.Trim() + "|");
            st.Append(regP210.DT_REF.Trim() + "|");

            contadorBlocoP++;
            contadorRegP210++;

            return st;
        }

        #endregion RegistroP210

        #region RegistroP990

        /// <summary>
        /// Gera Registro RegistroP990.
        /// </summary>
        public StringBuilder GerarRegP990()
        {
            // Incremented before the count is read so that P990's own line is included. After
            // P001, P010, P100 and P200, the block counter reaches 5 and QTD_LIN_P is "5".
            contadorBlocoP++;
            StringBuilder st = new StringBuilder();
            RegP990 regP990 = new RegP990();

            regP990.QTD_LIN_P = contadorBlocoP.ToString();

            st.Append("|" + regP990.REG.Trim() + "|");
            st.Append(regP990.QTD_LIN_P + "|");

            // Only the P990 counter rises here, since the block counter already did above.
            contadorRegP990++;

            return st;
        }

        #endregion RegistroP990

        #endregion Métodos
    }
}
