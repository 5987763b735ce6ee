using EvveTia.Classes.SpedContrib.Registros.BlocoM;
using System;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    /// <summary>
    /// Builds one pipe-delimited text line per call for each record of the M block. Every builder
    /// adds one to the block-wide line counter and one to its own record counter, so one instance
    /// should serve exactly one file. Calling a builder counts the line even if the caller throws
    /// the returned text away.
    /// </summary>
    public class BlocoMGerarTxt
    {
        /// <summary>
        /// Counts every line of the block written so far, including M990 once it is built.
        /// </summary>
        private long contadorBlocoM = 0;

        /// <summary>
        /// These counters only ever increase, and nothing resets them. Reusing the instance for
        /// another file carries the old totals forward.
        /// </summary>
        private long contadorRegM001 = 0;
        private long contadorRegM100 = 0;
        private long contadorRegM105 = 0;
        private long contadorRegM200 = 0;
        private long contadorRegM205 = 0;
        private long contadorRegM210 = 0;
        private long contadorRegM400 = 0;
        private long contadorRegM410 = 0;
        private long contadorRegM500 = 0;
        private long contadorRegM505 = 0;
        private long contadorRegM600 = 0;
        private long contadorRegM605 = 0;
        private long contadorRegM610 = 0;
        private long contadorRegM800 = 0;
        private long contadorRegM810 = 0;
        private long contadorRegM990 = 0;

        /// <summary>
        /// Contador do Bloco M
        /// </summary>
        public long ContadorBlocoM
        {
            get
            {
                return contadorBlocoM;
            }
        }

        /// <summary>
        /// Contador Registro M001
        /// </summary>
        public long ContadorRegM001
        {
            get
            {
                return contadorRegM001;
            }
        }

        /// <summary>
        /// Contador Registro M100
        /// </summary>
        public long ContadorRegM100
        {
            get
            {
                return contadorRegM100;
            }
        }

        /// <summary>
        /// Contador Registro M105
        /// </summary>
        public long ContadorRegM105
        {
            get
            {
                return contadorRegM105;
            }
        }

        /// <summary>
        /// Contador Registro M200
        /// </summary>
        public long ContadorRegM200
        {
            get
            {
                return contadorRegM200;
            }
        }

        /// <summary>
        /// Contador Registro M205
        /// </summary>
        public long ContadorRegM205
        {
            get
            {
                return contadorRegM205;
            }
        }

        /// <summary>
        /// Contador Registro M210
        /// </summary>
        public long ContadorRegM210
        {
            get
            {
                return contadorRegM210;
            }
        }

        /// <summary>
        /// Contador Registro M400
        /// </summary>
        public long ContadorRegM400
        {
            get
            {
                return contadorRegM400;
            }
        }

        /// <summary>
        /// Contador Registro M410
        /// </summary>
        public long ContadorRegM410
        {
            get
            {
                return contadorRegM410;
            }
        }

        /// <summary>
        /// Contador Registro M500
        /// </summary>
        public long ContadorRegM500
        {
            get
            {
                return contadorRegM500;
            }
        }

        /// <summary>
        /// Contador Registro M505
        /// </summary>
        public long ContadorRegM505
        {
            get
            {
                return contadorRegM505;
            }
        }

        /// <summary>
        /// Contador Registro M600
        /// </summary>
        public long ContadorRegM600
        {
            get
            {
                return contadorRegM600;
            }
        }

        /// <summary>
        /// Contador Registro M605
        /// </summary>
        public long ContadorRegM605
        {
            get
            {
                return contadorRegM605;
            }
        }

        /// <summary>
        /// Contador Registro M610
        /// </summary>
        public long ContadorRegM610
        {
            get
            {
                return contadorRegM610;
            }
        }

        /// <summary>
        /// Contador Registro M800
        /// </summary>
        public long ContadorRegM800
        {
            get
            {
                return contadorRegM800;
            }
        }

        /// <summary>
        /// Contador Registro M810
        /// </summary>
        public long ContadorRegM810
        {
            get
            {
                return contadorRegM810;
            }
        }

        /// <summary>
        /// Contador Registro M990
        /// </summary>
        public long ContadorRegM990 { get => contadorRegM990; }

        #region Gerar M

        /// <summary>
        /// Use the default "0" when the block carries data. The flag is written exactly as given,
        /// after trimming.
        /// </summary>
        public StringBuilder GerarRegM001(string indMov = "0")
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM001
            {
                IND_MOV = indMov
            };

            // Each line starts and ends with "|" and has no line terminator. The caller joins the
            // lines.
            strBuilder.Append($"|{reg.REG.Trim()}|");
            // Trim is called on every field, so a null value in any field throws
            // NullReferenceException before a line is produced. Fields meant to be blank are set
            // to "" for this reason.
            strBuilder.Append(reg.IND_MOV.Trim() + "|");

            // Incremented after the text is built, so an exception thrown while formatting leaves
            // the counters unchanged.
            contadorBlocoM++;
            contadorRegM001++;

            return strBuilder;
        }

        public StringBuilder GerarRegM100(
            decimal totalCreditoPis,
            decimal totalBaseCreditoPis,
            decimal aliquotaPis,
            decimal totalDebitoPis,
            decimal totalCreditoPisPeriodoAnterior)
        {
            // Positive means credit is left over after the debit; zero or negative means none is.
            decimal vlCreditoDisponivel = (totalCreditoPis + totalCreditoPisPeriodoAnterior) - totalDebitoPis;
            string indCredOri = string.Empty;
            string vlCredDesc = string.Empty;
            string sldCredPeriodo = string.Empty;

            // The split depends on whether last period's credit alone covers this period's debit.
            // If it does not, current credit fills the gap. If it does, no current credit is used.
            if (totalCreditoPisPeriodoAnterior < totalDebitoPis)
            {
                // Worked example with credit 100, prior 30 and debit 80. The sum 130 exceeds 80,
                // so the indicator is "1", the amount used is 80 - 30 = 50, and the balance is 130
                // - 80 = 50.
                indCredOri = totalCreditoPis + totalCreditoPisPeriodoAnterior > totalDebitoPis ? ("1") : ("0");
                // Worked example with credit 20, prior 30 and debit 80. The sum 50 does not exceed
                // 80, so all 20 of current credit is used, the indicator is "0", and the balance
                // is "0,00".
                vlCredDesc = totalCreditoPis + totalCreditoPisPeriodoAnterior > totalDebitoPis ? ((totalDebitoPis - totalCreditoPisPeriodoAnterior).ToString("0.00")) : (totalCreditoPis.ToString("0.00"));
                sldCredPeriodo = totalCreditoPis + totalCreditoPisPeriodoAnterior > totalDebitoPis ? ((totalCreditoPis + totalCreditoPisPeriodoAnterior - totalDebitoPis).ToString("0.00")) : ("0,00");
            }
            else
            {
                // This branch is reached only when prior >= debit. Here the available value is
                // credit + prior - debit, which is positive whenever credit > 0 or prior > debit.
                indCredOri = vlCreditoDisponivel > 0 ? ("1") : ("0");
                vlCredDesc = "0,00";
                // Worked example with credit 10, prior 100 and debit 80. Available is 30, so the
                // indicator is "1", the amount used is "0,00", and the balance is the current
                // credit of 10, because none of it was consumed.
                sldCredPeriodo = vlCreditoDisponivel > 0 ? (totalCreditoPis.ToString("0.00")) : ("0,00");
            }

            var strBuilder = new StringBuilder();

            var reg = new RegM100
            {
                COD_CRED = "101",                   //No âmbito da Contribuição para o PIS/Pasep e da Cofins a tabela de natureza de crédito para apuração da contribuição não cumulativa será a do Anexo Único da Instrução Normativa RFB nº 796, de 2 de agosto de 2017.
                IND_CRED_ORI = "0",                        //0 = Crédito vinculado exclusivamente a receitas tributadas no mercado interno, 1 = Crédito vinculado exclusivamente a receitas não-tributadas no mercado interno, 2 = Crédito vinculado exclusivamente a receitas de exportação, 3 = Crédito vinculado a receitas tributadas e não-tributadas no mercado interno, 4 = Crédito vinculado a receitas tributadas no mercado interno e de exportação, 5 = Crédito vinculado a receitas não-tributadas no mercado interno e de exportação, 9 = Crédito vinculado a receitas tributadas e não-tributadas no mercado interno e de exportação 
                VL_BC_PIS = totalBaseCreditoPis.ToString("0.00"), /*Os valores dos créditos apurados na forma dos incisos III, IV, V, VIII, X e XIII do art. 3º, inclusive os decorrentes de eventos de incorporação, fusão ou cisão, bem como das aquisições de pessoa jurídica em geral optante pelo Simples Nacional, devem ser calculados em relação a bases de cálculos próprias.*/
                ALIQ_PIS = aliquotaPis.ToString("0.0000"),
                QUANT_BC_PIS = "0,00",               //Somente para operação por unidade de medida de produto: campo a ser preenchido quando a pessoa jurídica aufere receitas de venda dos produtos relacionados na Lei nº 10.925, de 2004, art. 1º, e Lei nº 10.485, de 2002, anexo.
                ALIQ_PIS_QUANT = "",                //Somente para operação por unidade de medida de produto: valor em reais da contribuição por unidade de produto vendido.
                VL_CRED = totalCreditoPis.ToString("0.00"),               // Valor do crédito encontrado no documento
                VL_AJUS_ACRES = "0,00",              //Valor dos ajustes acrescidos oriundos de saldos credores de períodos anteriores (decorrentes da legislação do PIS/PASEP).
                VL_AJUS_REDUC = "0,00",              //Valor dos ajustes reduzidos oriundos de saldos credores de períodos anteriores (decorrentes da legislação do PIS/PASEP).
                VL_CRED_DIF = "0,00",                //Valor dos créditos diferidos do período (decorrente da legislação da Cofins).
                VL_CRED_DISP = totalCreditoPis.ToString("0.00"),         //Valor total de crédito disponível no período. Corresponde ao valor do crédito encontrado no documento.
                IND_DESC_CRED = indCredOri,            //Indicador da utilização do crédito disponível no período
                VL_CRED_DESC = vlCredDesc,            //Valor do crédito utilizado no período
                SLD_CRED = sldCredPeriodo//Saldo de créditos para utilização em períodos futuros
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.COD_CRED.Trim() + "|");
            strBuilder.Append(reg.IND_CRED_ORI.Trim() + "|");
            // Decimal values pass through ToString with a custom format, which uses the current
            // culture's decimal separator. Fixed zeros are written as the literal "0,00" with a
            // comma.
            strBuilder.Append(reg.VL_BC_PIS.Trim() + "|");
            // Rates use four decimals, so 1.65 becomes 1,6500 or 1.6500 depending on the culture.
            strBuilder.Append(reg.ALIQ_PIS.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.ALIQ_PIS_QUANT.Trim() + "|");
            strBuilder.Append(reg.VL_CRED.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_ACRES.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_REDUC.Trim() + "|");
            strBuilder.Append(reg.VL_CRED_DIF.Trim() + "|");
            strBuilder.Append(reg.VL_CRED_DISP.Trim() + "|");
            strBuilder.Append(reg.IND_DESC_CRED.Trim() + "|");
            strBuilder.Append(reg.VL_CRED_DESC.Trim() + "|");
            strBuilder.Append(reg.SLD_CRED.Trim() + "|");

            contadorBlocoM++;
            contadorRegM100++;

            return strBuilder;
        }

        public StringBuilder GerarRegM105(
            string codigoCreditoPis,
            decimal totalBaseCalculoCreditoPis)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM105
            {
                NAT_BC_CRED = codigoCreditoPis,
                CST_PIS = "50",
                VL_BC_PIS_TOT = totalBaseCalculoCreditoPis.ToString("0.00"),
                VL_BC_PIS_CUM = "0,00",
                VL_BC_PIS_NC = totalBaseCalculoCreditoPis.ToString("0.00"),
                VL_BC_PIS = totalBaseCalculoCreditoPis.ToString("0.00"),
                QUANT_BC_PIS_TOT = "",
                QUANT_BC_PIS = "",
                DESC_CRED = "0,00"
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.NAT_BC_CRED.Trim() + "|");
            strBuilder.Append(reg.CST_PIS.Trim() + "|");
            strBuilder.Append(reg.VL_BC_PIS_TOT.Trim() + "|");
            strBuilder.Append(reg.VL_BC_PIS_CUM.Trim() + "|");
            strBuilder.Append(reg.VL_BC_PIS_NC.Trim() + "|");
            strBuilder.Append(reg.VL_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_PIS_TOT.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.DESC_CRED.Trim() + "|");

            contadorBlocoM++;
            contadorRegM105++;

            return strBuilder;
        }

        /// <summary>
        /// Pass the same three totals given to GerarRegM100 so the credit used and the balance
        /// match between the two lines.
        /// </summary>
        public StringBuilder GerarRegM200(
            decimal totalDebitoPis,
            decimal totalCreditoPis,
            decimal totalCreditoPisPeriodoAnterior)
        {
            var strBuilder = new StringBuilder();
            decimal vlCreditoDisponivel = (totalCreditoPis + totalCreditoPisPeriodoAnterior) - totalDebitoPis;
            // This is the amount payable, never negative. Worked example with debit 80, credit 20
            // and prior 30 gives 80 - 50 = 30. With credit 60 it gives 0.
            decimal vlTotalContRec = totalDebitoPis > (totalCreditoPis + totalCreditoPisPeriodoAnterior) ? totalDebitoPis - (totalCreditoPis + totalCreditoPisPeriodoAnterior) : 0;
            string vlTotalDescont = string.Empty;
            string vlContNcRec = string.Empty;
            string vlCreditoDescontPeriodoAnterior = string.Empty;

            if (totalCreditoPisPeriodoAnterior < totalDebitoPis)
            {
                // The amount of current credit used follows the same rule as VL_CRED_DESC in M100,
                // so the two records agree for the same inputs.
                vlTotalDescont = totalCreditoPis + totalCreditoPisPeriodoAnterior > totalDebitoPis ? ((totalDebitoPis - totalCreditoPisPeriodoAnterior).ToString("0.00")) : (totalCreditoPis.ToString("0.00"));
                // When prior is below debit, all prior credit counts as used. For example, prior
                // 30 against debit 80 uses 30.
                vlCreditoDescontPeriodoAnterior = totalCreditoPisPeriodoAnterior.ToString("0.00");
                // This is zero whenever credit plus prior exceed the debit. Otherwise it equals
                // the payable amount from line 344.
                vlContNcRec = totalCreditoPis + totalCreditoPisPeriodoAnterior > totalDebitoPis ? ("0,00") : vlTotalContRec.ToString("0.00");
            }
            else
            {
                vlTotalDescont = "0,00";
                // When prior covers the debit, only the debit's worth of prior credit is used. For
                // example, prior 100 against debit 80 uses 80 and leaves no current credit
                // consumed.
                vlCreditoDescontPeriodoAnterior = totalDebitoPis.ToString("0.00");
                // In this branch the available value is at least zero. It is zero only when prior
                // equals debit and credit is zero, and then the payable amount is also zero.
                vlContNcRec = vlCreditoDisponivel > 0 ? ("0,00") : vlTotalContRec.ToString("0.00");
            }
            var reg = new RegM200
            {
                VL_TOT_CONT_NC_PER = totalDebitoPis.ToString("0.00"),//Valor total da contribuição não cumulativa do período
                VL_TOT_CRED_DESC = vlTotalDescont,//Corresponde ao valor total do crédito utilizado no período, encontrado no registro M100
                VL_TOT_CRED_DESC_ANT = vlCreditoDescontPeriodoAnterior,//Valor do crédito de períodos anteriores utilizado no período
                VL_TOT_CONT_NC_DEV = vlTotalContRec.ToString("0.00"),//Valor da contribuição não cumulativa a recolher devida referente ao período
                VL_RET_NC = "0,00",//Valor total de retenções efetuadas
                VL_OUT_DED_NC = "0,00",
                VL_CONT_NC_REC = vlContNcRec,
                VL_TOT_CONT_CUM_PER = "0,00",
                VL_RET_CUM = "0,00",
                VL_OUT_DED_CUM = "0,00",
                VL_CONT_CUM_REC = "0,00",
                VL_TOT_CONT_REC = vlTotalContRec.ToString("0.00")
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.VL_TOT_CONT_NC_PER.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CRED_DESC.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CRED_DESC_ANT.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CONT_NC_DEV.Trim() + "|");
            strBuilder.Append(reg.VL_RET_NC.Trim() + "|");
            strBuilder.Append(reg.VL_OUT_DED_NC.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_NC_REC.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CONT_CUM_PER.Trim() + "|");
            strBuilder.Append(reg.VL_RET_CUM.Trim() + "|");
            strBuilder.Append(reg.VL_OUT_DED_CUM.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_CUM_REC.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CONT_REC.Trim() + "|");

            contadorBlocoM++;
            contadorRegM200++;

            return strBuilder;
        }

        public StringBuilder GerarRegM205(
            decimal valorContribuicao)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM205
            {
                NUM_CAMPO = "08", //Deve se preencher com o número do campo do PER/DCOMP a que se refere o ajuste.
                COD_REC = "810902",//Campo 05 (Código da Receita), relativo ao PER/DCOMP que deu origem ao crédito objeto do ajuste acrescido ou reduzido.
                VL_DEBITO = valorContribuicao.ToString("0.00")
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.NUM_CAMPO.Trim() + "|");
            strBuilder.Append(reg.COD_REC.Trim() + "|");
            strBuilder.Append(reg.VL_DEBITO.Trim() + "|");

            contadorBlocoM++;
            contadorRegM205++;

            return strBuilder;
        }

        public StringBuilder GerarRegM210(
            decimal totalBaseDebitoPis,
            decimal aliquotaDebitoPis,
            decimal valorDebitosPis)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM210
            {
                COD_CONT = "01", //Tabela 4.18 do Guia Prático EFD-PIS/Cofins 
                VL_REC_BRT = totalBaseDebitoPis.ToString("0.00"),
                VL_BC_CONT = totalBaseDebitoPis.ToString("0.00"),
                VL_AJUS_ACRES_BC_PIS = "0,00",
                VL_AJUS_REDUC_BC_PIS = "0,00",
                VL_BC_CONT_AJUS = totalBaseDebitoPis.ToString("0.00"),
                ALIQ_PIS = aliquotaDebitoPis.ToString("0.0000"),
                QUANT_BC_PIS = "",
                ALIQ_PIS_QUANT = "",
                VL_CONT_APUR = valorDebitosPis.ToString("0.00"),
                VL_AJUS_ACRES = "0,00",
                VL_AJUS_REDUC = "0,00",
                VL_CONT_DIFER = "0,00",
                VL_CONT_DIFER_ANT = "0,00",
                VL_CONT_PER = valorDebitosPis.ToString("0.00")
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.COD_CONT.Trim() + "|");
            strBuilder.Append(reg.VL_REC_BRT.Trim() + "|");
            strBuilder.Append(reg.VL_BC_CONT.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_ACRES_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_REDUC_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.VL_BC_CONT_AJUS.Trim() + "|");
            strBuilder.Append(reg.ALIQ_PIS.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.ALIQ_PIS_QUANT.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_APUR.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_ACRES.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_REDUC.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_DIFER.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_DIFER_ANT.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_PER.Trim() + "|");

            contadorBlocoM++;
            contadorRegM210++;

            return strBuilder;
        }

        public StringBuilder GerarRegM215(
            decimal totalBaseDebitoPis,
            decimal aliquotaDebitoPis,
            decimal valorDebitosPis)
        {
            var strBuilder = new StringBuilder();

            // No fields are set, so this line holds only the record code.
            var reg = new RegM215
            {
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");

            contadorBlocoM++;
            contadorRegM210++;

            return strBuilder;
        }

        public StringBuilder GerarRegM400(string CstPis, decimal totalValoresIsentoPis, string codigoPlanoConta)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM400
            {
                CST_PIS = CstPis,
                VL_TOT_REC = totalValoresIsentoPis.ToString("0.00"),
                COD_CTA = codigoPlanoConta,//Preencher com o código da conta, relacionado no registro I050 da respectiva base de dados.
                DESC_COMPL = ""
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.CST_PIS.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_REC.Trim() + "|");
            strBuilder.Append(reg.COD_CTA.Trim() + "|");
            strBuilder.Append(reg.DESC_COMPL.Trim() + "|");

            contadorBlocoM++;
            contadorRegM400++;

            return strBuilder;
        }

        public StringBuilder GerarRegM410(decimal totalValoresIsentoPis, string codigoPlanoConta, string Cst)
        {
            // Only CST "04" maps to nature code "002". Every other value, including null or "4"
            // without the leading zero, maps to "999", because the comparison is exact and
            // ordinal.
            var cstNatRec = Cst == "04" ? "002" : "999";
            var strBuilder = new StringBuilder();

            var reg = new RegM410
            {
                NAT_REC = cstNatRec,
                VL_REC = totalValoresIsentoPis.ToString("0.00"),
                COD_CTA = codigoPlanoConta,//Preencher com o código da conta, relacionado no registro I050 da respectiva base de dados.
                DESC_COMPL = ""
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.NAT_REC.Trim() + "|");
            strBuilder.Append(reg.VL_REC.Trim() + "|");
            strBuilder.Append(reg.COD_CTA.Trim() + "|");
            strBuilder.Append(reg.DESC_COMPL.Trim() + "|");

            contadorBlocoM++;
            contadorRegM410++;

            return strBuilder;
        }
        public StringBuilder GerarRegM500(
            decimal totalCreditoCofins,
            decimal totalBaseCalculoCreditoCofins,
            decimal aliquotaCofins,
            decimal totalDebitoCofins,
            decimal totalCreditoCofinsPeriodoAnterior)
        {
            var strBuilder = new StringBuilder();
            var vlCreditoDisponivel = (totalCreditoCofins + totalCreditoCofinsPeriodoAnterior) - totalDebitoCofins;
            string indCredOri = string.Empty;
            string vlCredDesc = string.Empty;
            string sldCredPeriodo = string.Empty;

            // This mirrors GerarRegM100 with the same rule and the same worked numbers.
            if (totalCreditoCofinsPeriodoAnterior < totalDebitoCofins)
            {
                indCredOri = totalCreditoCofins + totalCreditoCofinsPeriodoAnterior > totalDebitoCofins ? ("1") : ("0");
                vlCredDesc = totalCreditoCofins + totalCreditoCofinsPeriodoAnterior > totalDebitoCofins ? ((totalDebitoCofins - totalCreditoCofinsPeriodoAnterior).ToString("0.00")) : (totalCreditoCofins.ToString("0.00"));
                sldCredPeriodo = totalCreditoCofins + totalCreditoCofinsPeriodoAnterior > totalDebitoCofins ? ((totalCreditoCofins + totalCreditoCofinsPeriodoAnterior - totalDebitoCofins).ToString("0.00")) : ("0,00");
            }
            else
            {
                indCredOri = vlCreditoDisponivel > 0 ? ("1") : ("0");
                vlCredDesc = "0,00";
                // In this branch the balance is always the full current credit, even when
                // available is zero or negative. For example, credit 0, prior 80 and debit 80 give
                // a balance of 0,00, while credit 5, prior 200 and debit 80 give 5,00.
                sldCredPeriodo = totalCreditoCofins.ToString("0.00");
            }

            var reg = new RegM500
            {
                COD_CRED = "101",                   //No âmbito da Contribuição para o PIS/Pasep e da Cofins a tabela de natureza de crédito para apuração da contribuição não cumulativa será a do Anexo Único da Instrução Normativa RFB nº 796, de 2 de agosto de 2017.
                IND_CRED_ORI = "0",                        //0 = Crédito vinculado exclusivamente a receitas tributadas no mercado interno, 1 = Crédito vinculado exclusivamente a receitas não-tributadas no mercado interno, 2 = Crédito vinculado exclusivamente a receitas de exportação, 3 = Crédito vinculado a receitas tributadas e não-tributadas no mercado interno, 4 = Crédito vinculado a receitas tributadas no mercado interno e de exportação, 5 = Crédito vinculado a receitas não-tributadas no mercado interno e de exportação, 9 = Crédito vinculado a receitas tributadas e não-tributadas no mercado interno e de exportação 
                VL_BC_COFINS = totalBaseCalculoCreditoCofins.ToString("0.00"),/*Os valores dos créditos apurados na forma dos incisos III, IV, V, VIII, X e XIII do art. 3º, inclusive os decorrentes de eventos de incorporação, fusão ou cisão, bem como das aquisições de pessoa jurídica em geral optante pelo Simples Nacional, devem ser calculados em relação a bases de cálculos próprias.*/
                ALIQ_COFINS = aliquotaCofins.ToString("0.0000"),
                QUANT_BC_COFINS = "0,00",              //Somente para operação por unidade de medida de produto: campo a ser preenchido quando a pessoa jurídica aufere receitas de venda dos produtos relacionados na Lei nº 10.925, de 2004, art. 1º, e Lei nº 10.485, de 2002, anexo.
                ALIQ_COFINS_QUANT = "",              //Somente para operação por unidade de medida de produto: valor em reais da contribuição por unidade de produto vendido.
                VL_CRED = totalCreditoCofins.ToString("0.00"),              // Valor do crédito encontrado no documento
                VL_AJUS_ACRES = "0,00",             //Valor dos ajustes acrescidos oriundos de saldos credores de períodos anteriores (decorrentes da legislação do PIS/PASEP).
                VL_AJUS_REDUC = "0,00",             //Valor dos ajustes reduzidos oriundos de saldos credores de períodos anteriores (decorrentes da legislação do PIS/PASEP).
                VL_CRED_DIFER = "0,00",               //Valor dos créditos diferidos do período (decorrente da legislação da Cofins).
                VL_CRED_DISP = totalCreditoCofins.ToString("0.00"),//Valor total de crédito disponível no período. Corresponde ao valor do crédito encontrado no documento.
                IND_DESC_CRED = indCredOri,           //Indicador da utilização do crédito disponível no período
                VL_CRED_DESC = vlCredDesc,          //Valor do crédito utilizado no período
                SLD_CRED = sldCredPeriodo //Saldo de créditos para utilização em períodos futuros
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.COD_CRED.Trim() + "|");
            strBuilder.Append(reg.IND_CRED_ORI.Trim() + "|");
            strBuilder.Append(reg.VL_BC_COFINS.Trim() + "|");
            strBuilder.Append(reg.ALIQ_COFINS.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_COFINS.Trim() + "|");
            strBuilder.Append(reg.ALIQ_COFINS_QUANT.Trim() + "|");
            strBuilder.Append(reg.VL_CRED.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_ACRES.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_REDUC.Trim() + "|");
            strBuilder.Append(reg.VL_CRED_DIFER.Trim() + "|");
            strBuilder.Append(reg.VL_CRED_DISP.Trim() + "|");
            strBuilder.Append(reg.IND_DESC_CRED.Trim() + "|");
            strBuilder.Append(reg.VL_CRED_DESC.Trim() + "|");
            strBuilder.Append(reg.SLD_CRED.Trim() + "|");

            contadorBlocoM++;
            contadorRegM500++;

            return strBuilder;
        }

        public StringBuilder GerarRegM505(
            string codigoCreditoCofins,
            decimal totalBaseCalculoCreditoCofins)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM505
            {
                NAT_BC_CRED = codigoCreditoCofins,     //No âmbito da Contribuição para o PIS/Pasep e da Cofins a tabela de natureza de crédito para apuração da contribuição não cumulativa será a do Anexo Único da Instrução Normativa RFB nº 796, de 2 de agosto de 2017.
                CST_COFINS = "50",         //Tabela do Guia Prático EFD-PIS/Cofins - Tabela 4.3.3 Preencher de acordo com o Capítulo 8, tópicos 8.2.3 e 8.3.4 do Manual do leiaute da escrituração PIS e da Cofins na versão 1.23, publicado pela Receita Federal do Brasil 
                VL_BC_COFINS_TOT = totalBaseCalculoCreditoCofins.ToString("0.00"),
                VL_BC_COFINS_CUM = "",
                VL_BC_COFINS_NC = totalBaseCalculoCreditoCofins.ToString("0.00"),
                VL_BC_COFINS = totalBaseCalculoCreditoCofins.ToString("0.00"),
                QUANT_BC_COFINS_TOT = "",
                QUANT_BC_COFINS = "",
                DESC_CRED = "0,00"//Valor total do crédito da Cofins descontado no período, correspondente ao valor total do Registro M500
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.NAT_BC_CRED.Trim() + "|");
            strBuilder.Append(reg.CST_COFINS.Trim() + "|");
            strBuilder.Append(reg.VL_BC_COFINS_TOT.Trim() + "|");
            strBuilder.Append(reg.VL_BC_COFINS_CUM.Trim() + "|");
            strBuilder.Append(reg.VL_BC_COFINS_NC.Trim() + "|");
            strBuilder.Append(reg.VL_BC_COFINS.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_COFINS_TOT.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_COFINS.Trim() + "|");
            strBuilder.Append(reg.DESC_CRED.Trim() + "|");

            contadorBlocoM++;
            contadorRegM505++;

            return strBuilder;
        }

        /// <summary>
        /// Pass the same three totals given to GerarRegM500 so M500 and M600 stay consistent.
        /// </summary>
        public StringBuilder GerarRegM600(
            decimal totalDebitoCofins,
            decimal totalCreditoCofins,
            decimal totalCreditoCofinsPeriodoAnterior)
        {
            var vlCreditoDisponivel = (totalCreditoCofins + totalCreditoCofinsPeriodoAnterior) - totalDebitoCofins;
            var strBuilder = new StringBuilder();
            // This is the amount payable, floored at zero, computed the same way as in
            // GerarRegM200.
            decimal vlTotalContRec = totalDebitoCofins > (totalCreditoCofins + totalCreditoCofinsPeriodoAnterior) ? totalDebitoCofins - (totalCreditoCofins + totalCreditoCofinsPeriodoAnterior) : 0;
            string vlTotalDescont = string.Empty;
            string vlCreditoDescontPeriodoAnterior = string.Empty;
            string vlContNcRec = string.Empty;

            if (totalCreditoCofinsPeriodoAnterior < totalDebitoCofins)
            {
                vlTotalDescont = totalCreditoCofins + totalCreditoCofinsPeriodoAnterior > totalDebitoCofins ? ((totalDebitoCofins - totalCreditoCofinsPeriodoAnterior).ToString("0.00")) : (totalCreditoCofins.ToString("0.00"));
                // When prior is below debit, all prior credit is reported as used.
                vlCreditoDescontPeriodoAnterior = totalCreditoCofinsPeriodoAnterior.ToString("0.00");
                vlContNcRec = totalCreditoCofins + totalCreditoCofinsPeriodoAnterior > totalDebitoCofins ? ("0,00") : vlTotalContRec.ToString("0.00");
            }
            else
            {
                vlTotalDescont = "0,00";
                // When prior covers the debit, the debit amount is reported as used.
                vlCreditoDescontPeriodoAnterior = totalDebitoCofins.ToString("0.00");
                vlContNcRec = vlCreditoDisponivel > 0 ? ("0,00") : vlTotalContRec.ToString("0.00");
            }
            var reg = new RegM600
            {
                VL_TOT_CONT_NC_PER = totalDebitoCofins.ToString("0.00"),//Valor total da contribuição não cumulativa do período
                VL_TOT_CRED_DESC = vlTotalDescont,//Corresponde ao valor total do crédito utilizado no período, encontrado no registro M500
                VL_TOT_CRED_DESC_ANT = vlCreditoDescontPeriodoAnterior,//Valor do crédito de períodos anteriores utilizado no período
                VL_TOT_CONT_NC_DEV = vlTotalContRec.ToString("0.00"),//Valor da contribuição não cumulativa a recolher devida referente ao período
                VL_RET_NC = "0,00",//Valor total de retenções efetuadas
                VL_OUT_DED_NC = "0,00",
                VL_CONT_NC_REC = vlContNcRec,
                VL_TOT_CONT_CUM_PER = "0,00",
                VL_RET_CUM = "0,00",
                VL_OUT_DED_CUM = "0,00",
                VL_CONT_CUM_REC = "0,00",
                VL_TOT_CONT_REC = vlTotalContRec.ToString("0.00") //Valor total da contribuição a recolher no período.
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.VL_TOT_CONT_NC_PER.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CRED_DESC.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CRED_DESC_ANT.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CONT_NC_DEV.Trim() + "|");
            strBuilder.Append(reg.VL_RET_NC.Trim() + "|");
            strBuilder.Append(reg.VL_OUT_DED_NC.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_NC_REC.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CONT_CUM_PER.Trim() + "|");
            strBuilder.Append(reg.VL_RET_CUM.Trim() + "|");
            strBuilder.Append(reg.VL_OUT_DED_CUM.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_CUM_REC.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_CONT_REC.Trim() + "|"); //Valor total da contribuição a recolher no período.

            contadorBlocoM++;
            contadorRegM600++;

            return strBuilder;
        }

        public StringBuilder GerarRegM605(
            decimal valorContribuicao)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM605
            {
                NUM_CAMPO = "08", //Número do campo do PER/DCOMP a que se refere o ajuste acrescido
                COD_REC = "217201",//Campo 05 (Código da Receita), relativo ao PER/DCOMP que deu origem ao crédito objeto do ajuste acrescido ou reduzido.
                VL_DEBITO = valorContribuicao.ToString("0.00")
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.NUM_CAMPO.Trim() + "|");
            strBuilder.Append(reg.COD_REC.Trim() + "|");
            strBuilder.Append(reg.VL_DEBITO.Trim() + "|");

            contadorBlocoM++;
            contadorRegM605++;

            return strBuilder;
        }

        public StringBuilder GerarRegM610(
            decimal totalBaseDebitoCofins,
            decimal aliquotaDebitoCofins,
            decimal valorDebitosCofins)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM610
            {
                COD_CONT = "01",//Tabela 4.18 do Guia Prático EFD-PIS/Cofins
                VL_REC_BRT = totalBaseDebitoCofins.ToString("0.00"),
                VL_BC_CONT = totalBaseDebitoCofins.ToString("0.00"),
                VL_AJUS_ACRES_BC_PIS = "0,00",
                VL_BC_CONT_AJUS = "0,00",
                VL_AJUS_REDUC_BC_PIS = totalBaseDebitoCofins.ToString("0.00"),
                ALIQ_COFINS = aliquotaDebitoCofins.ToString("0.0000"),
                QUANT_BC_COFINS = "0,00",
                ALIQ_COFINS_QUANT = "",
                VL_CONT_APUR = valorDebitosCofins.ToString("0.00"),
                VL_AJUS_ACRES = "0,00",
                VL_AJUS_REDUC = "0,00",
                VL_CONT_DIFER = "0,00",
                VL_CONT_DIFER_ANT = "0,00",
                VL_CONT_PER = valorDebitosCofins.ToString("0.00")
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.COD_CONT.Trim() + "|");
            strBuilder.Append(reg.VL_REC_BRT.Trim() + "|");
            strBuilder.Append(reg.VL_BC_CONT.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_ACRES_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.VL_BC_CONT_AJUS.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_REDUC_BC_PIS.Trim() + "|");
            strBuilder.Append(reg.ALIQ_COFINS.Trim() + "|");
            strBuilder.Append(reg.QUANT_BC_COFINS.Trim() + "|");
            strBuilder.Append(reg.ALIQ_COFINS_QUANT.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_APUR.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_ACRES.Trim() + "|");
            strBuilder.Append(reg.VL_AJUS_REDUC.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_DIFER.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_DIFER_ANT.Trim() + "|");
            strBuilder.Append(reg.VL_CONT_PER.Trim() + "|");

            contadorBlocoM++;
            contadorRegM610++;

            return strBuilder;
        }

        public StringBuilder GerarRegM800(string CstCofins, decimal totalValoresIsentoCofins, string codigoPlanoConta)
        {
            var strBuilder = new StringBuilder();

            var reg = new RegM800
            {
                CST_COFINS = CstCofins,     //Tabela 4.3.3 do Guia Prático EFD-PIS/Cofins Preencher de acordo com o Capítulo 8, tópicos 8.2.3 e 8.3.4 do Manual do Leiaute da Escrituração PIS e da Cofins na versão 1.23, publicado pela Receita Federal do Brasil 
                VL_TOT_REC = totalValoresIsentoCofins.ToString("0.00"),
                COD_CTA = codigoPlanoConta,//Preencher com o código da conta, relacionado no registro I050 da respectiva base de dados.
                DESC_COMPL = ""
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.CST_COFINS.Trim() + "|");
            strBuilder.Append(reg.VL_TOT_REC.Trim() + "|");
            strBuilder.Append(reg.COD_CTA.Trim() + "|");
            strBuilder.Append(reg.DESC_COMPL.Trim() + "|");

            contadorBlocoM++;
            contadorRegM800++;

            return strBuilder;
        }

        public StringBuilder GerarRegM810(
            decimal totalValoresIsentoCofins,
            string codigoPlanoConta,
            string Cst
            )
        {
            // The same exact-match rule as in GerarRegM410 applies: only "04" maps to "002", and
            // everything else maps to "999".
            var codNatRec = Cst == "04" ? "002" : "999";
            var strBuilder = new StringBuilder();

            var reg = new RegM810
            {
                NAT_REC = codNatRec,     //Tabela 4.3.4 do Guia Prático EFD-PIS/Cofins 
                VL_REC = totalValoresIsentoCofins.ToString("0.00"),
                COD_CTA = codigoPlanoConta,//Preencher com o código da conta, relacionado no registro I050 da respectiva base de dados.
                DESC_COMPL = ""
            };

            strBuilder.Append($"|{reg.REG.Trim()}|");
            strBuilder.Append(reg.NAT_REC.Trim() + "|");
            strBuilder.Append(reg.VL_REC.Trim() + "|");
            strBuilder.Append(reg.COD_CTA.Trim() + "|");
            strBuilder.Append(reg.DESC_COMPL.Trim() + "|");

            contadorBlocoM++;
            contadorRegM810++;

            return strBuilder;
        }

        public StringBuilder GerarRegM990()
        {
            // The block counter is raised before it is read, so the closing line counts itself.
            // For example, after M001, M100 and M200 the counter is 3; this step makes it 4, and 4
            // is the value written in QTD_LIN_M.
            contadorBlocoM++;

            var strBuilder = new StringBuilder();

            // This must be the last builder called for the block. Any line built after it is
            // missing from the total already written here.
            var regM990 = new RegM990
            {
                QTD_LIN_M = contadorBlocoM.ToString()
            };

            strBuilder.Append($"|{regM990.REG.Trim()}|");
            strBuilder.Append(regM990.QTD_LIN_M + "|");

            contadorRegM990++;

            return strBuilder;
        }

        #endregion Gerar M
    }
}
