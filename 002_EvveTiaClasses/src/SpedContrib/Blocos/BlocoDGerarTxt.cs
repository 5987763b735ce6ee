/*
 * Builds the opening and closing lines of Bloco D as pipe-delimited text. Each line written adds
 * to a running count, and the closing line reports that count. GerarRegD001 must run before
 * GerarRegD990 so that the total includes it.
 */
using EvveTia.Classes.SpedContrib.Registros.BlocoD;
using System.Text;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    /// <summary>
    /// Classe responsável por gerar a estrutura do txt da Escrituração Fiscal Digital SPED PIS/COFINS do Bloco D
    /// </summary>
    public class BlocoDGerarTxt
    {
        /// <summary>
        /// Running total of lines written for the block, raised by both generators and read by D990
        /// as its line count.
        /// </summary>
        private long contadorBlocoD = 0;
        private long contadorRegD001 = 0;
        private long contadorRegD990 = 0;

        public long ContadorBlocoD => contadorBlocoD;
        public long ContadorRegistroD001 => contadorRegD001;
        public long ContadorRegistroD990 => contadorRegD990;

        public StringBuilder GerarRegD001()
        {
            StringBuilder reg = new StringBuilder();

            var d001 = new RegD001
            {
                IND_MOV = "1"
            };

            // Each line opens with a pipe and every field is followed by one, giving
            // |REG|IND_MOV|.
            reg.Append(string.Format("|{0}|", d001.REG.Trim()));
            reg.Append($"{ d001.IND_MOV.Trim() }|");

            contadorBlocoD++;
            contadorRegD001++;
            return reg;
        }

        /// <summary>
        /// Gerar estrutura do Registro D990
        /// </summary>
        public StringBuilder GerarRegD990()
        {
            // The counter goes up before it is read so the closing line counts itself: one D001
            // call followed by this one gives QTD_LIN_D "2".
            contadorBlocoD++;
            StringBuilder reg = new StringBuilder();

            var d990 = new RegD990
            {
                QTD_LIN_D = contadorBlocoD.ToString()
            };

            reg.Append(string.Format("|{0}|", d990.REG.Trim()));
            reg.Append($"{ d990.QTD_LIN_D }|");

            contadorRegD990++;
            return reg;
        }

    }
}
