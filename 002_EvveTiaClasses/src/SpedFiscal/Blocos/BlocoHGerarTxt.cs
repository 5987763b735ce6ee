/*
 * Builds the pipe-delimited text lines of block H, one record per call. Each GerarReg method fills
 * a record object, then trims its fields and joins them as |REG|field|...| in a new StringBuilder.
 * It also adds one to that record's counter and to the shared contadorBlocoH. GerarRegH990 belongs
 * last, because it writes contadorBlocoH as the block's line total. The counters live on the
 * instance and only ever grow.
 */
using EvveTia.Classes.Historico;
using EvveTia.Classes.SpedFiscal.Registros.BlocoH;
using System;
using System.Text;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoHGerarTxt
    {
        #region Propriedades
        //Blocos
        private long contadorBlocoH = 0;
        public long ContadorBlocoH
        {
            get { return contadorBlocoH; }
        }
        //Registros
        private long contadorRegH001 = 0;
        public long ContadorRegistroH001
        {
            get { return contadorRegH001; }
        }
        private long contadorRegH005 = 0;
        public long ContadorRegistroH005
        {
            get { return contadorRegH005; }
        }
        private long contadorRegH010 = 0;
        public long ContadorRegistroH010
        {
            get { return contadorRegH010; }
        }
        private long contadorRegH020 = 0;
        public long ContadorRegistroH020
        {
            get { return contadorRegH020; }
        }
        private long contadorRegH990 = 0;
        public long ContadorRegistroH990
        {
            get { return contadorRegH990; }
        }
        #endregion

        /// <summary>
        /// Inicio de bloco com dados do inventario de fim de ano
        /// </summary>
        public StringBuilder GerarRegH001()
        {
            // IND_MOV is fixed to "0", so the line is always "|H001|0|".
            var sb = new StringBuilder();

            var RegH001 = new RegH001
            {
                IND_MOV = "0"
            };

            sb.Append("|" + RegH001.REG.Trim() + "|");
            sb.Append(RegH001.IND_MOV.Trim() + "|");

            // The counters advance once the text is built, even if the caller never writes sb, so
            // only call this when the line will be emitted.
            this.contadorBlocoH++;
            this.contadorRegH001++;

            return sb;
        }

        /// <summary>
        /// dataInventario is written as given apart from Trim, so a null value throws at Trim;
        /// MOT_INV is always "01".
        /// </summary>
        public StringBuilder GerarRegH005(string dataInventario, decimal totalInventario)
        {
            var sb = new StringBuilder();

            // The "0.00" format rounds to two places and uses the current culture's decimal
            // separator; for example, 1234.5 gives "1234.50" under a culture that uses a point.
            var RegH005 = new RegH005
            {
                DT_INV = dataInventario,
                VL_INV = totalInventario.ToString("0.00"),
                MOT_INV = "01"
            };

            sb.Append("|" + RegH005.REG.Trim() + "|");
            sb.Append(RegH005.DT_INV.Trim() + "|");
            sb.Append(RegH005.VL_INV.Trim() + "|");
            sb.Append(RegH005.MOT_INV.Trim() + "|");            

            this.contadorBlocoH++;
            this.contadorRegH005++;

            return sb;
        }

        public StringBuilder GerarRegH010(ProdEstoqueMes produto, string codContaAnaliticaContabil)
        {
            var sb = new StringBuilder();

            // VL_ITEM and VL_ITEM_IR both come from Valor times Quantidade cast to decimal, so
            // Valor 2.50 and Quantidade 4 give "10.00". QTD uses the "0" format and is rounded, so
            // Quantidade 2.6 prints as "3" while VL_ITEM uses 2.6.
            var RegH010 = new RegH010
            {
                COD_ITEM = produto.CodProduto.ToString(),
                UNID = produto.UniComer,
                QTD = produto.Quantidade.ToString("0"),
                VL_UNIT = produto.Valor.ToString("0.00"),
                VL_ITEM = (produto.Valor * (decimal)produto.Quantidade).ToString("0.00"),
                IND_PROP = "0",
                COD_PART = "", //Informar o código de participante (campo 02 do registro 0150)
                TXT_COMPL = "", //Preencher este campo apenas se o campo IND_PROP = 1. Informar o report
                COD_CTA = codContaAnaliticaContabil,   //Conta analítica do saldo do estoque escriturado nesse Registro
                VL_ITEM_IR = (produto.Valor * (decimal)produto.Quantidade).ToString("0.00"),
            };

            // COD_PART and TXT_COMPL are empty, so they appear as "||". A null UNID or COD_CTA
            // would throw at Trim.
            sb.Append("|" + RegH010.REG.Trim() + "|");
            sb.Append(RegH010.COD_ITEM.Trim() + "|");
            sb.Append(RegH010.UNID.Trim() + "|");
            sb.Append(RegH010.QTD.Trim() + "|");
            sb.Append(RegH010.VL_UNIT.Trim() + "|");
            sb.Append(RegH010.VL_ITEM.Trim() + "|");
            sb.Append(RegH010.IND_PROP.Trim() + "|");
            sb.Append(RegH010.COD_PART.Trim() + "|");
            sb.Append(RegH010.TXT_COMPL.Trim() + "|");
            sb.Append(RegH010.COD_CTA.Trim() + "|");
            sb.Append(RegH010.VL_ITEM_IR.Trim() + "|");

            this.contadorBlocoH++;
            this.contadorRegH010++;

            return sb;
        }

        public StringBuilder GerarRegH020(ProdEstoqueMes produto)
        {
            var sb = new StringBuilder();

            // CST_ICMS is left-padded with zeros to three characters, so "60" becomes "060", and
            // longer values pass through unchanged; BC_ICMS is taken from produto.Total.
            var RegH020 = new RegH020
            {
                CST_ICMS = produto.CstIcms.PadLeft(3, '0'),
                BC_ICMS = produto.Total.ToString("0.00"),
                VL_ICMS = produto.ValorIcms.ToString("0.00"),

            };

            sb.Append("|" + RegH020.REG.Trim() + "|");
            sb.Append(RegH020.CST_ICMS.Trim() + "|");
            sb.Append(RegH020.BC_ICMS.Trim() + "|");
            sb.Append(RegH020.VL_ICMS.Trim() + "|");


            this.contadorBlocoH++;
            this.contadorRegH020++;

            return sb;
        }

        public StringBuilder GerarRegH990()
        {
            // The block counter is incremented before it is read, so the total includes this H990
            // line. For example, H001, H005, two H010 and H990 give QTD_LIN_H "5".
            this.contadorBlocoH++;
            var sb = new StringBuilder();

            var RegH990 = new RegH990
            {
                QTD_LIN_H = contadorBlocoH.ToString(),
            };

            sb.Append("|" + RegH990.REG.Trim() + "|");
            sb.Append(RegH990.QTD_LIN_H.Trim() + "|");

            this.contadorRegH990++;

            return sb;
        }
    }
}
