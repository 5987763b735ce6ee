/*
 * Emits the opening and closing lines of block G the same way BlocoDGerarTxt does for block D.
 * GerarRegG001 writes a fixed IND_MOV of "1" and counts one line. GerarRegG990 writes the total
 * number of block G lines. Counters belong to the instance and are never reset, so each block
 * needs a fresh instance and must be closed on the instance that opened it.
 */
using System.Text;
using EvveTia.Classes.SpedFiscal.Registros.BlocoG;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoGGerarTxt
    {
        private long contadorBlocoG = 0;

        private long contadorRegG001 = 0;
        private long contadorRegG990 = 0;

        public long ContadorBlocoG
        {
            get { return contadorBlocoG; }
        }

        public long ContadorRegistroG001
        {
            get { return contadorRegG001; }
        }

        public long ContadorRegistroG990
        {
            get { return contadorRegG990; }
        }

        public StringBuilder GerarRegG001()
        {
            StringBuilder stbRegistro = new StringBuilder();
            RegG001 lRegistro = new RegG001 {IND_MOV = "1"};

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.IND_MOV.Trim() + "|");

            contadorBlocoG++;
            contadorRegG001++;

            return stbRegistro;
        }

        public StringBuilder GerarRegG990()
        {
            // Incremented before the line is built so the total includes the G990 line; after a
            // single GerarRegG001 call the value written is 2.
            contadorBlocoG++;

            StringBuilder stbRegistro = new StringBuilder();

            RegG990 lRegistro = new RegG990
            {
                QTD_LIN_G = contadorBlocoG.ToString()
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.QTD_LIN_G.Trim() + "|");

            contadorRegG990++;

            return stbRegistro;
        }
    }
}
