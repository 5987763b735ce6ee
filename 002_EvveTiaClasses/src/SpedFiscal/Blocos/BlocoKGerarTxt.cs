/*
 * Builds block K's opening and closing lines. GerarRegK001 writes "|K001|1|", and GerarRegK990
 * writes the block's line total. Each call adds one to the shared contadorBlocoK and to its own
 * record counter. Because K990 counts itself, calling K001 and then K990 yields "|K990|2|".
 */
using EvveTia.Classes.SpedFiscal.Registros.BlocoK;
using System;
using System.Text;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoKGerarTxt
    {
        #region Propriedades
        //Blocos
        private long contadorBlocoK = 0;
        public long ContadorBlocoK
        {
            get { return contadorBlocoK; }
        }
        //Registros
        private long contadorRegK001 = 0;
        public long ContadorRegistroK001
        {
            get { return contadorRegK001; }
        }
        private long contadorRegK990 = 0;
        public long ContadorRegistroK990
        {
            get { return contadorRegK990; }
        }
        #endregion

        public StringBuilder GerarRegK001()
        {
            var sb = new StringBuilder();

            var RegK001 = new RegK001
            {
                IND_MOV = "1"
            };

            sb.Append("|" + RegK001.REG.Trim() + "|");
            sb.Append(RegK001.IND_MOV.Trim() + "|");

            this.contadorBlocoK++;
            this.contadorRegK001++;

            return sb;
        }


        public StringBuilder GerarRegK990()
        {
            // Incrementing first makes QTD_LIN_K include this closing line; any K line generated
            // after this call is not counted in it.
            this.contadorBlocoK++;
            var sb = new StringBuilder();

            var RegK990 = new RegK990
            {
                QTD_LIN_K = contadorBlocoK.ToString(),
            };

            sb.Append("|" + RegK990.REG.Trim() + "|");
            sb.Append(RegK990.QTD_LIN_K.Trim() + "|");

            this.contadorRegK990++;

            return sb;
        }
    }
}
