/*
 * Emits the opening and closing lines of block D as pipe-delimited text, counting each line on the
 * instance. GerarRegD001 writes the register code with a fixed IND_MOV of "1". GerarRegD990 closes
 * the block with the number of block D lines written so far, so it must come last and on the same
 * instance.
 */
using System.Text;
using EvveTia.Classes.SpedFiscal.Registros.BlocoD;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoDGerarTxt
    {
        private long contadorBlocoD = 0;
        private long contadorRegD001 = 0;
        private long contadorRegD990 = 0;

        public long ContadorBlocoD
        {
            get { return contadorBlocoD; }
        }

        public long ContadorRegistroD001
        {
            get { return contadorRegD001; }
        }

        public long ContadorRegistroD990
        {
            get { return contadorRegD990; }
        }

        public StringBuilder GerarRegD001()
        {
            StringBuilder stbRegistro = new StringBuilder();
            RegD001 lRegistro = new RegD001 {IND_MOV = "1"};

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.IND_MOV.Trim() + "|");

            contadorBlocoD++;
            contadorRegD001++;

            return stbRegistro;
        }

        public StringBuilder GerarRegD990()
        {
            // Incremented before the line is built so the total includes this closing line: after
            // one GerarRegD001 call the counter becomes 2 and QTD_LIN_D is written as "2".
            contadorBlocoD++;

            StringBuilder stbRegistro = new StringBuilder();

            RegD990 lRegistro = new RegD990
            {
                QTD_LIN_D = contadorBlocoD.ToString()
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.QTD_LIN_D.Trim() + "|");

            contadorRegD990++;

            return stbRegistro;
        }
    }
}
