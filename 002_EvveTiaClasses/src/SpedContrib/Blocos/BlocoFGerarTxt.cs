/*
 * Writes the Bloco F lines of the SPED PIS/COFINS text. Each generator returns one pipe-delimited
 * line and adds one to the block counter and one to its own register counter. The usual sequence
 * is F001, then F010, then any number of F100 lines, and F990 last. F990 reports how many lines
 * the instance has generated, itself included, so anything generated after it is left out of the
 * total.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.SpedContrib.Registros.BlocoF;
using System;
using System.Text;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    /// <summary>
    /// Classe responsável por gerar a estrutura do txt do Bloco F
    /// </summary>
    public class BlocoFGerarTxt
    {
        /// <summary>
        /// Shared by every generator here and never reset, so reusing an instance for a second
        /// block would carry the old total into that block's F990.
        /// </summary>
        private long contadorBlocoF = 0;
        private long contadorRegF001 = 0;
        private long contadorRegF010 = 0;
        private long contadorRegF100 = 0;
        private long contadorRegF990 = 0;
        public long ContadorBlocoF => contadorBlocoF;
        public long ContadorRegistroF001 => contadorRegF001;
        public long ContadorRegistroF010 => contadorRegF010;
        public long ContadorRegistroF100 => contadorRegF100;
        public long ContadorRegistroF990 => contadorRegF990;

        /// <summary>
        /// Registro F001, iniciar o bloco F e informar se ha dados
        /// </summary>
        public StringBuilder GerarRegF001(string IndicadorMovimento)
        {
            StringBuilder reg = new StringBuilder();

            var F001 = new RegF001
            {
                IND_MOV = IndicadorMovimento
            };

            // IND_MOV is written exactly as passed, only trimmed; a null indicator throws here.
            reg.Append($"|{F001.REG.Trim()}|");
            reg.Append($"{F001.IND_MOV.Trim()}|");

            contadorBlocoF++;
            contadorRegF001++;
            return reg;
        }

        /// <summary>
        /// Registro F010, construir os fatos geradores e calculo das contribuições
        /// de uma pessoa jurídica submetida ao regime de incidência não-cumulativa.
        /// </summary>
        public StringBuilder GerarRegF010(string CNPJEmpresa)
        {
            StringBuilder reg = new StringBuilder();

            var F010 = new RegF010
            {
                CNPJ = CNPJEmpresa
            };

            reg.Append("|" + F010.REG.Trim() + "|");
            // The CNPJ is written only trimmed, with no padding or digit check applied here.
            reg.Append($"{F010.CNPJ.Trim()}|");

            contadorBlocoF++;
            contadorRegF010++;
            return reg;
        }

        /// <summary>
        /// Registro F100, informar os dados do NFSE de interesse econômico
        /// e dados sobre seu processamento (geraçãoo de crédito)
        /// </summary>
        public StringBuilder GerarRegF100(int codPessoa, DateTime dataDoc, decimal valorDoc,
            decimal aliquotaPis, decimal aliquotaCofins)
        {
            // Dates are written as two-digit day, two-digit month and four-digit year with no
            // separators. Amounts and rates use "0.00", so two decimals always appear, and the
            // decimal separator follows the current culture.
            StringBuilder reg = new StringBuilder();

            // Fixed codes fill every field except the participant, date, amounts and rates. The
            // document value serves as the operation value and as both tax bases. Rates are
            // percentages divided by 100: a value of 1000 at PIS rate 1.65 gives 16.5, written
            // "16.50" after RoundDecimal(2), and a COFINS rate of 7.6 gives "76.00". COD_CTA,
            // COD_CCUS and DESC_DOC_OPER are empty, so their slots appear as consecutive pipes.
            var F100 = new RegF100
            {
                IND_OPER = "0",
                COD_PART = codPessoa.ToString(),
                COD_ITEM = "1AL",
                DT_OPER = dataDoc.ToString("ddMMyyyy"),
                VL_OPER = valorDoc.ToString("0.00"),
                CST_PIS = "50",
                VL_BC_PIS = valorDoc.ToString("0.00"),
                ALIQ_PIS = aliquotaPis.ToString("0.00"),
                VL_PIS = (valorDoc * (aliquotaPis / 100)).RoundDecimal(2).ToString("0.00"),
                CST_COFINS = "50",
                VL_BC_COFINS = valorDoc.ToString("0.00"),
                ALIQ_COFINS = aliquotaCofins.ToString("0.00"),
                VL_COFINS = (valorDoc * (aliquotaCofins / 100)).RoundDecimal(2).ToString("0.00"),
                NAT_BC_CRED = "05",
                IND_ORIG_CRED = "0",
                COD_CTA = "",
                COD_CCUS = "",
                DESC_DOC_OPER = ""
            };

            // The order of these appends fixes the column order of the line; moving one shifts
            // every later field.
            reg.Append($"|{F100.REG.Trim()}|");
            reg.Append($"{F100.IND_OPER.Trim()}|");
            reg.Append($"{F100.COD_PART.Trim()}|");
            reg.Append($"{F100.COD_ITEM.Trim()}|");
            reg.Append($"{F100.DT_OPER.Trim()}|");
            reg.Append($"{F100.VL_OPER.Trim()}|");
            reg.Append($"{F100.CST_PIS.Trim()}|");
            reg.Append($"{F100.VL_BC_PIS.Trim()}|");
            reg.Append($"{F100.ALIQ_PIS.Trim()}|");
            reg.Append($"{F100.VL_PIS.Trim()}|");
            reg.Append($"{F100.CST_COFINS.Trim()}|");
            reg.Append($"{F100.VL_BC_COFINS.Trim()}|");
            reg.Append($"{F100.ALIQ_COFINS.Trim()}|");
            reg.Append($"{F100.VL_COFINS.Trim()}|");
            reg.Append($"{F100.NAT_BC_CRED.Trim()}|");
            reg.Append($"{F100.IND_ORIG_CRED.Trim()}|");
            reg.Append($"{F100.COD_CTA.Trim()}|");
            reg.Append($"{F100.COD_CCUS.Trim()}|");
            reg.Append($"{F100.DESC_DOC_OPER.Trim()}|");

            contadorBlocoF++;
            contadorRegF100++;
            return reg;
        }

        /// <summary>
        /// Gerar estrutura do Registro F990
        /// </summary>
        public StringBuilder GerarRegF990()
        {
            // The counter goes up before it is read so the total includes F990: F001, F010, two
            // F100 lines and F990 give QTD_LIN_F "5".
            contadorBlocoF++;
            StringBuilder reg = new StringBuilder();

            var F990 = new RegF990
            {
                QTD_LIN_F = contadorBlocoF.ToString()
            };

            reg.Append("|" + F990.REG.Trim() + "|");
            reg.Append($"{F990.QTD_LIN_F}|");

            contadorRegF990++;
            return reg;
        }

    }
}
