using System;
using System.Text;

using EvveTia.Classes.Cat52;
using EvveTia.Classes.Config;
using EvveTia.Classes.Notas;
using EvveTia.Classes.SpedContrib.Registros.BlocoC;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    /// <summary>
    /// This class builds block C one line at a time. Each GerarRegXxxx returns a new StringBuilder
    /// holding a single pipe-delimited line, with a leading and a trailing '|' and no line break.
    /// Every call also increments the block total and that record's own counter. The caller must
    /// write the returned line for each call it makes, or the counters no longer match the file.
    /// </summary>
    public class BlocoCGerarTxt
    {
        // contador de bloco
        private long contadorBlocoC = 0;

        // contador de registros
        private long contadorRegC001 = 0;
        /// <summary>
        /// These per-record counters only ever grow by one per call and are exposed through the
        /// read-only properties below.
        /// </summary>
        private long contadorRegC010 = 0;
        private long contadorRegC100 = 0;
        private long contadorRegC170 = 0;
        private long contadorRegC175 = 0;
        private long contadorRegC180 = 0;
        private long contadorRegC181 = 0;
        private long contadorRegC185 = 0;
        private long contadorRegC490 = 0;
        private long contadorRegC491 = 0;
        private long contadorRegC495 = 0;
        private long contadorRegC500 = 0;
        private long contadorRegC501 = 0;
        private long contadorRegC505 = 0;
        private long contadorRegC990 = 0;




        // captura os contadores 

        public long ContadorBlocoC
        {
            get { return this.contadorBlocoC; }
        }

        public long ContadorRegistroC001
        {
            get { return this.contadorRegC001; }
        }

        public long ContadorRegistroC010
        {
            get { return this.contadorRegC010; }
        }

        public long ContadorRegistroC100
        {
            get { return this.contadorRegC100; }
        }

        public long ContadorRegistroC170
        {
            get { return this.contadorRegC170; }
        }

        public long ContadorRegistroC175
        {
            get { return this.contadorRegC175; }
        }

        public long ContadorRegistroC180
        {
            get { return this.contadorRegC180; }
        }

        public long ContadorRegistroC181
        {
            get { return this.contadorRegC181; }
        }

        public long ContadorRegistroC185
        {
            get { return this.contadorRegC185; }
        }

        public long ContadorRegistroC490
        {
            get { return this.contadorRegC490; }
        }

        public long ContadorRegistroC491
        {
            get { return this.contadorRegC491; }
        }

        public long ContadorRegistroC495
        {
            get { return this.contadorRegC495; }
        }

        public long ContadorRegistroC500
        {
            get { return this.contadorRegC500; }
        }

        public long ContadorRegistroC501
        {
            get { return this.contadorRegC501; }
        }

        public long ContadorRegistroC505
        {
            get { return this.contadorRegC505; }
        }

        public long ContadorRegistroC990
        {
            get { return this.contadorRegC990; }
        }



        /// <summary>
        /// This builds the block's opening line, with IND_MOV fixed at "0". It counts toward
        /// QTD_LIN_C like any other line.
        /// </summary>
        public StringBuilder GerarRegC001()
        {
            StringBuilder sb = new StringBuilder();

            RegC001 regC001 = new RegC001();
            {
                regC001.IND_MOV = "0";
            }

            sb.Append(string.Format("|{0}|", regC001.REG.Trim())); // REG
            sb.Append(regC001.IND_MOV + "|"); // IND_MOV

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C001
            this.contadorRegC001++;

            return sb;
        }



        /// <summary>
        /// This builds the establishment line. IND_ESCRI is always empty. A null cnpjEmpresa throws
        /// at the Trim below.
        /// </summary>
        public StringBuilder GerarRegC010(string cnpjEmpresa)
        {
            StringBuilder sb = new StringBuilder();

            RegC010 regC010 = new RegC010();
            {
                regC010.CNPJ = cnpjEmpresa;
                regC010.IND_ESCRI = "";
            }

            sb.Append(string.Format("|{0}|", regC010.REG.Trim())); // REG
            sb.Append(regC010.CNPJ.Trim() + "|"); // CNPJ
            sb.Append(regC010.IND_ESCRI.Trim() + "|"); // IND_ESCRI

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C010
            this.contadorRegC010++;

            return sb;
        }



        /// <summary>
        /// This builds the invoice header line. Which fields are filled depends on CodSituacaoNF.
        /// For "00" and "08", dates and values are filled. For "01", only the two dates are filled,
        /// both from the emission date. For any other code, dates, values and COD_PART are left
        /// blank. VL_ABAT_NT is filled only for "00".
        /// </summary>
        public StringBuilder GerarRegC100(NFBaseCab notaCab)
        {
            string dataEmissao = string.Empty;
            string dataEntSaida = string.Empty;
            string icms_BaseCalculo_Zerar_UmMarco = string.Empty;
            string icms_Valor_Zerar_UmMarco = string.Empty;

            // condições para preenchimento da data de emissão e de entrada / saida
            if (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08")
            {
                dataEmissao = notaCab.DataEmissao.ToString("ddMMyyyy"); // ex.: 01122017
                dataEntSaida = notaCab.DataLanc.ToString("ddMMyyyy"); // ex.: 01122017
            }
            else if (notaCab.CodSituacaoNF == "01")
            {
                dataEmissao = notaCab.DataEmissao.ToString("ddMMyyyy"); // ex.: 01122017
                dataEntSaida = notaCab.DataEmissao.ToString("ddMMyyyy"); // ex.: 01122017.
            }

            // condições para reenchimento de marco zero para empresa SIMPLES NACIONAL
            if ((notaCab.RegimeTrib == 1) && (notaCab.TipoOperacao == "0"))
            {
                icms_BaseCalculo_Zerar_UmMarco = "0,00";
                icms_Valor_Zerar_UmMarco = "0,00";
            }
            else
            {
                // ToString("0.00") uses the current culture's decimal separator, while the fixed
                // fields in this file are written as the literal "0,00". The two agree only when
                // the thread culture uses a comma, as pt-BR does.
                icms_BaseCalculo_Zerar_UmMarco = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.ValorBCIcms.ToString("0.00") : "";
                icms_Valor_Zerar_UmMarco = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.ValorIcms.ToString("0.00") : "";
            }

            // carrega formato
            StringBuilder sb = new StringBuilder();

            RegC100 regC100 = new RegC100()
            {
                IND_OPER = notaCab.TipoOperacao,
                IND_EMIT = notaCab.IndicadorEmitenteNF,
                COD_PART = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.CNPJCPF : "",
                COD_MOD = notaCab.ModeloNF,
                COD_SIT = notaCab.CodSituacaoNF,
                SER = notaCab.SerieNF,
                NUM_DOC = Convert.ToString(string.Format("{0:000000000}", Convert.ToInt64(notaCab.NumNF))),
                CHV_NFE = (notaCab.ModeloNF == "55" || notaCab.ModeloNF == "65") ? notaCab.ChaveNFE : "",
                DT_DOC = dataEmissao,
                DT_E_S = dataEntSaida,
                VL_DOC = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.TotalNF.ToString("0.00") : "",
                IND_PGTO = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "1" : "", // (0)à vista ou (1)à prazo
                VL_DESC = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "0,00" : "",
                VL_ABAT_NT = (notaCab.CodSituacaoNF == "00") ? "0,00" : "",
                VL_MERC = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.TotalNF.ToString("0.00") : "",
                IND_FRT = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "9" : "", // (9) sem frete
                VL_FRT = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "0,00" : "",
                VL_SEG = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "0,00" : "",
                VL_OUT_DA = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "0,00" : "",
                VL_BC_ICMS = icms_BaseCalculo_Zerar_UmMarco,
                VL_ICMS = icms_Valor_Zerar_UmMarco,
                VL_BC_ICMS_ST = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.ValorBCSubstTrib.ToString("0.00") : "",
                VL_ICMS_ST = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.ValorIcmsSubstTrib.ToString("0.00") : "",
                VL_IPI = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.ValorIpi.ToString("0.00") : "",
                VL_PIS = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.ValorPis.ToString("0.00") : "",
                VL_COFINS = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? notaCab.ValorCofins.ToString("0.00") : "",
                VL_PIS_ST = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "0,00" : "",
                VL_COFINS_ST = (notaCab.CodSituacaoNF == "00" || notaCab.CodSituacaoNF == "08") ? "0,00" : "",
            };

            sb.Append("|" + regC100.REG.Trim() + "|"); // REG
            sb.Append(regC100.IND_OPER.Trim() + "|"); // IND_OPER
            sb.Append(regC100.IND_EMIT.Trim() + "|"); // IND_EMIT
            sb.Append(regC100.COD_PART.Trim() + "|"); // COD_PART
            sb.Append(regC100.COD_MOD.Trim() + "|"); // COD_MOD
            sb.Append(regC100.COD_SIT.Trim() + "|"); // COD_SIT
            sb.Append(regC100.SER.Trim() + "|"); // SER
            sb.Append(regC100.NUM_DOC.Trim() + "|"); // NUM_DOC
            sb.Append(regC100.CHV_NFE.Trim() + "|"); // CHV_NFE
            sb.Append(regC100.DT_DOC.Trim() + "|"); // DT_DOC
            sb.Append(regC100.DT_E_S.Trim() + "|"); // DT_E_S
            sb.Append(regC100.VL_DOC.Trim() + "|"); // VL_DOC
            sb.Append(regC100.IND_PGTO.Trim() + "|"); // IND_PGTO
            sb.Append(regC100.VL_DESC.Trim() + "|"); // VL_DESC
            sb.Append(regC100.VL_ABAT_NT.Trim() + "|"); // VL_ABAT_NT
            sb.Append(regC100.VL_MERC.Trim() + "|"); // VL_MERC
            sb.Append(regC100.IND_FRT.Trim() + "|"); // IND_FRT 
            sb.Append(regC100.VL_FRT.Trim() + "|"); // VL_FRT 
            sb.Append(regC100.VL_SEG.Trim() + "|"); // VL_SEG 
            sb.Append(regC100.VL_OUT_DA.Trim() + "|"); // VL_OUT_DA
            sb.Append(regC100.VL_BC_ICMS.Trim() + "|"); // VL_BC_ICMS
            sb.Append(regC100.VL_ICMS.Trim() + "|"); // VL_ICMS
            sb.Append(regC100.VL_BC_ICMS_ST.Trim() + "|"); // VL_BC_ICMS_ST
            sb.Append(regC100.VL_ICMS_ST.Trim() + "|"); // VL_ICMS_ST
            sb.Append(regC100.VL_IPI.Trim() + "|"); // VL_IPI
            sb.Append(regC100.VL_PIS.Trim() + "|"); // VL_PIS 
            sb.Append(regC100.VL_COFINS.Trim() + "|"); // VL_COFINS
            sb.Append(regC100.VL_PIS_ST.Trim() + "|"); // VL_PIS_ST
            // Unlike the fields above, VL_COFINS_ST is appended without Trim. A value set to null
            // here would still be written as an empty field.
            sb.Append(regC100.VL_COFINS_ST + "|"); // VL_COFINS_ST

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C100
            this.contadorRegC100++;

            return sb;
        }



        /// <summary>
        /// This builds one item line for an invoice. tipoOperacao selects the IPI situation code,
        /// and codPlanoContas defaults to "0" when the caller has no account code.
        /// </summary>
        public StringBuilder GerarRegC170(NFBaseItens notaItem, string tipoOperacao, string codPlanoContas = "0")
        {
            StringBuilder sb = new StringBuilder();

            RegC170 regC170 = new RegC170()
            {
                NUM_ITEM = Convert.ToString(string.Format("{0:000}", notaItem.SeqItem)),
                COD_ITEM = notaItem.CodProduto.ToString(), // passa código do produto
                DESCR_COMPL = notaItem.DescricaoProduto, // passa descrição do produto
                QTD = Convert.ToInt32(notaItem.Quantidade).ToString(), // pega o campo de QTD como inteiro
                UNID = notaItem.UniComer, // passa unidade comercial do item
                VL_ITEM = notaItem.TotalItem.ToString("0.00"), // passa valor total do item
                VL_DESC = "0,00",
                IND_MOV = "0",
                CST_ICMS = notaItem.CST, // CST ICMS
                CFOP = notaItem.CFOP, // CFOP 
                COD_NAT = notaItem.CFOP, // Deixei o mesmo do CFOP
                VL_BC_ICMS = notaItem.ValorBCIcms.ToString("0.00"), // Base de Cálculo do ICMS
                ALIQ_ICMS = notaItem.AliquotaIcms.ToString("0.00"), // Passa a Aliquota do ICMS 
                VL_ICMS = notaItem.ValorIcms.ToString("0.00"), // Passa o valor do ICMS
                VL_BC_ICMS_ST = notaItem.ValorBCSubstTrib.ToString("0.00"), // passa campos relaconais a ICMSST
                ALIQ_ST = notaItem.AliquotaIcmsSubstTrib.ToString("0.00"),
                VL_ICMS_ST = notaItem.ValorIcmsSubstTrib.ToString("0.00"),
                IND_APUR = "0", // Indica se o tributo de IPI está sendo apurado por mês (0) ou por operação (1)
                CST_IPI = (tipoOperacao == "0") ? "02" : "52",
                COD_ENQ = "",
                VL_BC_IPI = notaItem.IpiBaseCalculo.ToString("0.00"), // valores obrigatórios
                ALIQ_IPI = notaItem.IpiAliquota.ToString("0.00"),
                VL_IPI = notaItem.IpiValor.ToString("0.00"),
                CST_PIS = notaItem.PisCST, // passa CST PIS
                VL_BC_PIS = notaItem.PisBaseCalculo.ToString("0.00"), // valores obrigatórios
                ALIQ_PIS = notaItem.PisAliquota.ToString("0.00"),
                QUANT_BC_PIS = "",
                ALIQ_PIS_QUANT = "",
                VL_PIS = notaItem.PisValor.ToString("0.00"), // valores obrigatórios
                CST_COFINS = notaItem.CofinsCST, // COD CST COFINS
                VL_BC_COFINS = notaItem.CofinsBaseCalculo.ToString("0.00"), // Passa o valor da base de cálculo do COFINS
                ALIQ_COFINS = notaItem.CofinsAliquota.ToString("0.00"), // Passa o valor da aliquota do COFINS
                QUANT_BC_COFINS = "",
                ALIQ_COFINS_QUANT = "",
                VL_COFINS = notaItem.CofinsValor.ToString("0.00"), // Passa o valor do COFINS
                COD_CTA = codPlanoContas,
            };

            // Each field below is Trimmed, so a null string in any of those fields throws
            // NullReferenceException. COD_CTA is appended without Trim and tolerates null.
            sb.Append("|" + regC170.REG.Trim() + "|"); // REG
            sb.Append(regC170.NUM_ITEM.Trim() + "|"); // NUM_ITEM
            sb.Append(regC170.COD_ITEM.Trim() + "|"); // COD_ITEM
            sb.Append(regC170.DESCR_COMPL.Trim() + "|"); // DESCR_COMPL
            sb.Append(regC170.QTD.Trim() + "|"); // QTD
            sb.Append(regC170.UNID.Trim() + "|"); // UNID
            sb.Append(regC170.VL_ITEM.Trim() + "|"); // VL_ITEM
            sb.Append(regC170.VL_DESC.Trim() + "|"); // VL_DESC
            sb.Append(regC170.IND_MOV.Trim() + "|"); // IND_MOV
            sb.Append(regC170.CST_ICMS.Trim() + "|"); // CST_ICMS
            sb.Append(regC170.CFOP.Trim() + "|"); // CFOP
            sb.Append(regC170.COD_NAT.Trim() + "|"); // COD_NAT
            sb.Append(regC170.VL_BC_ICMS.Trim() + "|"); // VL_BC_ICMS
            sb.Append(regC170.ALIQ_ICMS.Trim() + "|"); // ALIQ_ICMS
            sb.Append(regC170.VL_ICMS.Trim() + "|"); // VL_ICMS
            sb.Append(regC170.VL_BC_ICMS_ST.Trim() + "|"); // VL_BC_ICMS_ST
            sb.Append(regC170.ALIQ_ST.Trim() + "|"); // ALIQ_ST
            sb.Append(regC170.VL_ICMS_ST.Trim() + "|"); // VL_ICMS_ST
            sb.Append(regC170.IND_APUR.Trim() + "|"); // IND_APUR
            sb.Append(regC170.CST_IPI.Trim() + "|"); // CST_IPI
            sb.Append(regC170.COD_ENQ.Trim() + "|"); // COD_ENQ
            sb.Append(regC170.VL_BC_IPI.Trim() + "|"); // VL_BC_IPI
            sb.Append(regC170.ALIQ_IPI.Trim() + "|"); // ALIQ_IPI
            sb.Append(regC170.VL_IPI.Trim() + "|"); // VL_IPI
            sb.Append(regC170.CST_PIS.Trim() + "|"); // CST_PIS
            sb.Append(regC170.VL_BC_PIS.Trim() + "|"); // VL_BC_PIS
            sb.Append(regC170.ALIQ_PIS.Trim() + "|"); // ALIQ_PIS
            sb.Append(regC170.QUANT_BC_PIS.Trim() + "|"); // QUANT_BC_PIS
            sb.Append(regC170.ALIQ_PIS_QUANT.Trim() + "|"); // ALIQ_PIS_QUANT
            sb.Append(regC170.VL_PIS.Trim() + "|"); // VL_PIS
            sb.Append(regC170.CST_COFINS.Trim() + "|"); // CST_COFINS
            sb.Append(regC170.VL_BC_COFINS.Trim() + "|"); // VL_BC_COFINS
            sb.Append(regC170.ALIQ_COFINS.Trim() + "|"); // ALIQ_COFINS
            sb.Append(regC170.QUANT_BC_COFINS.Trim() + "|"); // QUANT_BC_COFINS
            sb.Append(regC170.ALIQ_COFINS_QUANT.Trim() + "|"); // ALIQ_COFINS_QUANT
            sb.Append(regC170.VL_COFINS.Trim() + "|"); // VL_COFINS
            // COD_CTA comes straight from the caller and is not Trimmed, so surrounding spaces
            // reach the file as given.
            sb.Append(regC170.COD_CTA + "|"); // COD_CTA

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C170
            this.contadorRegC170++;

            // passa linha para TXT
            return sb;
        }



        /// <summary>
        /// This builds the consolidated item line for NFC-e invoices. VL_DESC, the quantity-based
        /// fields and INFO_COMPL are always empty. Fields from CST_PIS onward are appended without
        /// Trim.
        /// </summary>
        public StringBuilder GerarRegC175(NFBaseItens nfBaseItem, string codPlanoContas = "0")
        {
            StringBuilder sb = new StringBuilder();

            RegC175 regC175 = new RegC175()
            {
                CFOP = nfBaseItem.CFOP,
                VL_OPR = nfBaseItem.TotalItem.ToString("0.00"),
                VL_DESC = "", // opcional
                CST_PIS = nfBaseItem.PisCST,
                VL_BC_PIS = nfBaseItem.PisBaseCalculo.ToString("0.00"),
                ALIQ_PIS = nfBaseItem.PisAliquota.ToString("0.00"),
                QUANT_BC_PIS = "", // apenas caso utiliza uma alíquota por litro, real ou qualquer outra medida de volume.
                ALIQ_PIS_QUANT = "", // deixar vazio pois não temos esse caso na Cia.
                VL_PIS = nfBaseItem.PisValor.ToString("0.00"),
                CST_COFINS = nfBaseItem.CofinsCST,
                VL_BC_COFINS = nfBaseItem.CofinsBaseCalculo.ToString("0.00"),
                ALIQ_COFINS = nfBaseItem.CofinsAliquota.ToString("0.00"),
                QUANT_BC_COFINS = "", // deixar vazio pois não temos esse caso na Cia.
                ALIQ_COFINS_QUANT = "", // deixar vazio pois não temos esse caso na Cia.
                VL_COFINS = nfBaseItem.CofinsValor.ToString("0.00"),
                COD_CTA = codPlanoContas,
                INFO_COMPL = "" // uso opcional
            };

            sb.Append("|" + regC175.REG.Trim() + "|"); // REG
            sb.Append(regC175.CFOP.Trim() + "|"); // CFOP
            sb.Append(regC175.VL_OPR.Trim() + "|"); // VL_OPR
            sb.Append(regC175.VL_DESC.Trim() + "|"); // VL_DESC
            sb.Append(regC175.CST_PIS + "|"); // CST_PIS
            sb.Append(regC175.VL_BC_PIS + "|"); // VL_BC_PIS
            sb.Append(regC175.ALIQ_PIS + "|"); // ALIQ_PIS
            sb.Append(regC175.QUANT_BC_PIS + "|"); // QUANT_BC_PIS
            sb.Append(regC175.ALIQ_PIS_QUANT + "|"); // ALIQ_PIS_QUANT
            sb.Append(regC175.VL_PIS + "|"); // VL_PIS
            sb.Append(regC175.CST_COFINS + "|"); // CST_COFINS
            sb.Append(regC175.VL_BC_COFINS + "|"); // VL_BC_COFINS
            sb.Append(regC175.ALIQ_COFINS + "|"); // ALIQ_COFINS
            sb.Append(regC175.QUANT_BC_COFINS + "|"); // QUANT_BC_COFINS
            sb.Append(regC175.ALIQ_COFINS_QUANT + "|"); // ALIQ_COFINS_QUANT
            sb.Append(regC175.VL_COFINS + "|"); // VL_COFINS
            sb.Append(regC175.COD_CTA + "|"); // COD_CTA
            sb.Append(regC175.INFO_COMPL + "|"); // INFO_COMPL

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C175
            this.contadorRegC175++;

            return sb;
        }



        /// <summary>
        /// This builds the consolidated line for one item over a date range. COD_MOD is always
        /// "65", so this line covers NFC-e only. dataInicial and dataFinal are written as given, so
        /// the caller must already have formatted them the way the other date fields are, ddMMyyyy.
        /// </summary>
        public StringBuilder GerarRegC180(NFBaseItens nfBaseItem, string dataInicial, string dataFinal)
        {
            StringBuilder sb = new StringBuilder();

            RegC180 regC180 = new RegC180()
            {
                COD_MOD = "65", // [2D] Cupom Fiscal e [65] NFCe
                DT_DOC_INI = dataInicial, // data do primeiro documento
                DT_DOC_FIN = dataFinal, // data do último documento
                COD_ITEM = nfBaseItem.CodProduto.ToString(),
                COD_NCM = nfBaseItem.CodNCM,
                EX_IPI = "", // Campo opcional
                VL_TOT_ITEM = nfBaseItem.TotalItem.ToString("0.00") // valor total do item
            };

            sb.Append("|" + regC180.REG.Trim() + "|"); // REG
            sb.Append(regC180.COD_MOD.Trim() + "|"); // COD_MOD
            sb.Append(regC180.DT_DOC_INI.Trim() + "|"); // DT_DOC_INI
            sb.Append(regC180.DT_DOC_FIN.Trim() + "|"); // DT_DOC_FIN
            sb.Append(regC180.COD_ITEM + "|"); // COD_ITEM
            sb.Append(regC180.COD_NCM + "|"); // COD_NCM
            sb.Append(regC180.EX_IPI + "|"); // EX_IPI
            sb.Append(regC180.VL_TOT_ITEM + "|"); // VL_TOT_ITEM

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C180
            this.contadorRegC180++;

            return sb;
        }



        /// <summary>
        /// This builds the PIS detail line for the item in C180, with VL_DESC fixed at "0,00" and
        /// an empty COD_CTA. CST_PIS and CFOP are Trimmed and must not be null.
        /// </summary>
        public StringBuilder GerarRegC181(NFBaseItens nfBaseItens)
        {
            StringBuilder sb = new StringBuilder();

            RegC181 regC181 = new RegC181()
            {
                CST_PIS = nfBaseItens.PisCST,
                CFOP = nfBaseItens.CFOP,
                VL_ITEM = nfBaseItens.TotalItem.ToString("0.00"),
                VL_DESC = "0,00", // enviar como 0,00
                VL_BC_PIS = nfBaseItens.PisBaseCalculo.ToString("0.00"),
                ALIQ_PIS = nfBaseItens.PisAliquota.ToString("0.00"),
                QUANT_BC_PIS = "", // deixar vazio pois não temos esse caso na Cia.
                ALIQ_PIS_QUANT = "", // deixar vazio pois não temos esse caso na Cia.
                VL_PIS = nfBaseItens.PisValor.ToString("0.00"),
                COD_CTA = "" // não uso na Cia. (opcional)
            };

            sb.Append("|" + regC181.REG.Trim() + "|"); // REG
            sb.Append(regC181.CST_PIS.Trim() + "|"); // CST_PIS
            sb.Append(regC181.CFOP.Trim() + "|"); // CFOP
            sb.Append(regC181.VL_ITEM.Trim() + "|"); // VL_ITEM
            sb.Append(regC181.VL_DESC + "|"); // VL_DESC
            sb.Append(regC181.VL_BC_PIS + "|"); // VL_BC_PIS
            sb.Append(regC181.ALIQ_PIS + "|"); // ALIQ_PIS
            sb.Append(regC181.QUANT_BC_PIS + "|"); // QUANT_BC_PIS
            sb.Append(regC181.ALIQ_PIS_QUANT + "|"); // ALIQ_PIS_QUANT
            sb.Append(regC181.VL_PIS + "|"); // VL_PIS
            sb.Append(regC181.COD_CTA + "|"); // COD_CTA

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C181
            this.contadorRegC181++;

            return sb;
        }



        /// <summary>
        /// This builds the COFINS detail line for the item in C180, following the same rules as
        /// C181.
        /// </summary>
        public StringBuilder GerarRegC185(NFBaseItens nfBaseItens)
        {
            StringBuilder sb = new StringBuilder();

            RegC185 regC185 = new RegC185()
            {
                CST_COFINS = nfBaseItens.CofinsCST,
                CFOP = nfBaseItens.CFOP,
                VL_ITEM = nfBaseItens.TotalItem.ToString("0.00"),
                VL_DESC = "0,00", // enviar como 0,00
                VL_BC_COFINS = nfBaseItens.CofinsBaseCalculo.ToString("0.00"),
                ALIQ_COFINS = nfBaseItens.CofinsAliquota.ToString("0.00"),
                QUANT_BC_COFINS = "", // deixar vazio pois não temos esse caso na Cia.
                ALIQ_COFINS_QUANT = "", // deixar vazio pois não temos esse caso na Cia.
                VL_COFINS = nfBaseItens.CofinsValor.ToString("0.00"),
                COD_CTA = "" // não uso na Cia. (opcional)
            };

            sb.Append("|" + regC185.REG.Trim() + "|"); // REG
            sb.Append(regC185.CST_COFINS.Trim() + "|"); // CST_COFINS
            sb.Append(regC185.CFOP.Trim() + "|"); // CFOP
            sb.Append(regC185.VL_ITEM.Trim() + "|"); // VL_ITEM
            sb.Append(regC185.VL_DESC + "|"); // VL_DESC
            sb.Append(regC185.VL_BC_COFINS + "|"); // VL_BC_COFINS
            sb.Append(regC185.ALIQ_COFINS + "|"); // ALIQ_COFINS
            sb.Append(regC185.QUANT_BC_COFINS + "|"); // QUANT_BC_COFINS
            sb.Append(regC185.ALIQ_COFINS_QUANT + "|"); // ALIQ_COFINS_QUANT
            sb.Append(regC185.VL_COFINS + "|"); // VL_COFINS
            sb.Append(regC185.COD_CTA + "|"); // COD_CTA

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C185
            this.contadorRegC185++;

            return sb;
        }



        /// <summary>
        /// This builds the consolidation line for fiscal coupons over a period. COD_MOD is always
        /// "2D". As in C180, the two dates are written exactly as the caller passes them.
        /// </summary>
        public StringBuilder GerarRegC490(string dataInicial, string dataFinal)
        {
            StringBuilder sb = new StringBuilder();

            RegC490 regC490 = new RegC490()
            {
                DT_DOC_INI = dataInicial,
                DT_DOC_FIN = dataFinal,
                COD_MOD = "2D" // modelo 2D porque é cupom fiscal
            };

            sb.Append("|" + regC490.REG.Trim() + "|"); // REG
            sb.Append(regC490.DT_DOC_INI.Trim() + "|"); // DT_DOC_INI
            sb.Append(regC490.DT_DOC_FIN.Trim() + "|"); // DT_DOC_FIN
            sb.Append(regC490.COD_MOD + "|"); // COD_MOD

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C490
            this.contadorRegC490++;

            return sb;
        }



        /// <summary>
        /// This builds the PIS line for one coupon item from a Cat52 E15 record. VL_ITEM is the
        /// item's ValorLiquido.
        /// </summary>
        public StringBuilder GerarRegC491(Cat52RegE15 itemCupom)
        {
            StringBuilder sb = new StringBuilder();

            RegC491 regC491 = new RegC491()
            {
                COD_ITEM = itemCupom.CodProduto.ToString(),
                CST_PIS = (itemCupom.CstPis),
                CFOP = itemCupom.CFOP,
                VL_ITEM = itemCupom.ValorLiquido.ToString("0.00"),                
                VL_BC_PIS = itemCupom.PisBaseCalculo.ToString("0.00"),
                ALIQ_PIS = itemCupom.AliquotaPis.ToString("0.0000"),
                QUANT_BC_PIS = "",
                ALIQ_PIS_QUANT = "",
                VL_PIS = itemCupom.ValorPis.ToString("0.00"),
                COD_CTA = ""
            };

            sb.Append("|" + regC491.REG.Trim() + "|"); // REG
            sb.Append(regC491.COD_ITEM.Trim() + "|"); // COD_ITEM
            sb.Append(regC491.CST_PIS.Trim() + "|"); // CST_PIS
            sb.Append(regC491.CFOP.Trim() + "|"); // CFOP
            sb.Append(regC491.VL_ITEM.Trim() + "|"); // VL_ITEM
            sb.Append(regC491.VL_BC_PIS.Trim() + "|"); // VL_BC_PIS
            sb.Append(regC491.ALIQ_PIS.Trim() + "|"); // ALIQ_PIS
            sb.Append(regC491.QUANT_BC_PIS.Trim() + "|"); // QUANT_BC_PIS
            sb.Append(regC491.ALIQ_PIS_QUANT.Trim() + "|"); // ALIQ_PIS_QUANT
            sb.Append(regC491.VL_PIS.Trim() + "|"); // VL_PIS    
            sb.Append(regC491.COD_CTA + "|"); // COD_CTA

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C491
            this.contadorRegC491++;

            return sb;
        }

        /// <summary>
        /// This builds the COFINS line for one coupon item. It mirrors C491, including the
        /// four-decimal rate.
        /// </summary>
        public StringBuilder GerarRegC495(Cat52RegE15 itemCupom)
        {
            StringBuilder sb = new StringBuilder();

            RegC495 regC495 = new RegC495()
            {
                COD_ITEM = itemCupom.CodProduto.ToString(),
                CST_COFINS = (itemCupom.CstCofins),
                CFOP = itemCupom.CFOP,
                VL_ITEM = itemCupom.ValorLiquido.ToString("0.00"),
                VL_BC_COFINS = itemCupom.CofinsBaseCalculo.ToString("0.00"),
                ALIQ_COFINS = itemCupom.AliquotaCofins.ToString("0.0000"),
                QUANT_BC_COFINS = "",
                ALIQ_COFINS_QUANT = "",
                VL_COFINS = itemCupom.ValorCofins.ToString("0.00"),
                COD_CTA = ""
            };

            sb.Append("|" + regC495.REG.Trim() + "|"); // REG
            sb.Append(regC495.COD_ITEM.Trim() + "|"); // COD_ITEM
            sb.Append(regC495.CST_COFINS.Trim() + "|"); // CST_COFINS
            sb.Append(regC495.CFOP.Trim() + "|"); // CFOP
            sb.Append(regC495.VL_ITEM.Trim() + "|"); // VL_ITEM
            sb.Append(regC495.VL_BC_COFINS.Trim() + "|"); // VL_BC_COFINS
            sb.Append(regC495.ALIQ_COFINS.Trim() + "|"); // ALIQ_COFINS
            sb.Append(regC495.QUANT_BC_COFINS.Trim() + "|"); // QUANT_BC_COFINS
            sb.Append(regC495.ALIQ_COFINS_QUANT.Trim() + "|"); // ALIQ_COFINS_QUANT
            sb.Append(regC495.VL_COFINS.Trim() + "|"); // VL_COFINS
            sb.Append(regC495.COD_CTA + "|"); // COD_CTA

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C495
            this.contadorRegC495++;

            return sb;
        }



        /// <summary>
        /// This builds the header line for an electricity bill. Model "06", situation "00" and
        /// series "1" are fixed, and ICMS is always "0,00". DT_ENT always repeats DT_DOC. NUM_DOC
        /// is written without padding, unlike C100.
        /// </summary>
        public StringBuilder GerarRegC500(string cnpjCpf, long numDoc, DateTime dataDoc, decimal valorDoc, decimal valorPis, decimal valorCofins)
        {
            StringBuilder sb = new StringBuilder();

            RegC500 regC500 = new RegC500()
            {
                COD_PART = cnpjCpf,
                COD_MOD = "06",
                COD_SIT = "00",
                SER = "1",
                SUB = "",
                NUM_DOC = numDoc.ToString(),
                DT_DOC = dataDoc.ToString("ddMMyyyy"),
                DT_ENT= dataDoc.ToString("ddMMyyyy"),
                VL_DOC = valorDoc.ToString("0.00"),
                VL_ICMS = "0,00",
                COD_INF = "",
                VL_PIS = valorPis.ToString("0.00"),
                VL_COFINS = valorCofins.ToString("0.00"),
            };

            sb.Append("|" + regC500.REG.Trim() + "|"); // REG
            sb.Append(regC500.COD_PART.Trim() + "|"); // COD_PART
            sb.Append(regC500.COD_MOD.Trim() + "|"); // COD_MOD
            sb.Append(regC500.COD_SIT.Trim() + "|"); // COD_SIT
            sb.Append(regC500.SER.Trim() + "|"); // SER
            sb.Append(regC500.SUB.Trim() + "|"); // SUB
            sb.Append(regC500.NUM_DOC.Trim() + "|"); // NUM_DOC
            sb.Append(regC500.DT_DOC.Trim() + "|"); // DT_DOC
            sb.Append(regC500.DT_ENT.Trim() + "|"); // DT_ENT
            sb.Append(regC500.VL_DOC.Trim() + "|"); // VL_DOC
            sb.Append(regC500.VL_ICMS.Trim() + "|"); // VL_ICMS
            sb.Append(regC500.COD_INF.Trim() + "|"); // COD_INF
            sb.Append(regC500.VL_PIS.Trim() + "|"); // VL_PIS
            // VL_COFINS is appended without Trim. It is always a formatted number, so this has no
            // effect here.
            sb.Append(regC500.VL_COFINS + "|"); // VL_COFINS

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C500
            this.contadorRegC500++;

            return sb;
        }



        /// <summary>
        /// This builds the PIS credit line for an electricity bill. The base is the full item
        /// value, and the PIS is that base times the rate as a percentage, rounded to two places.
        /// For example, valorItem 1000.00 at aliquotaPis 1.65 gives 1000.00 * 0.0165 = 16.50.
        /// </summary>
        public StringBuilder GerarRegC501(decimal valorItem, decimal aliquotaPis)
        {
            StringBuilder sb = new StringBuilder();

            RegC501 regC501 = new RegC501()
            {
                CST_PIS = "50",
                VL_ITEM = valorItem.ToString("0.00"),
                NAT_BC_CRED = "04",
                VL_BC_PIS = valorItem.ToString("0.00"),
                ALIQ_PIS = aliquotaPis.ToString("0.00"),
                VL_PIS = (valorItem * (aliquotaPis / 100)).RoundDecimal(2).ToString("0.00"),
                COD_CTA = ""
            };

            sb.Append("|" + regC501.REG.Trim() + "|"); // REG
            sb.Append(regC501.CST_PIS.Trim() + "|"); // CST_PIS
            sb.Append(regC501.VL_ITEM.Trim() + "|"); // VL_ITEM
            sb.Append(regC501.NAT_BC_CRED.Trim() + "|"); // NAT_BC_CRED
            sb.Append(regC501.VL_BC_PIS.Trim() + "|"); // VL_BC_PIS
            sb.Append(regC501.ALIQ_PIS.Trim() + "|"); // ALIQ_PIS
            sb.Append(regC501.VL_PIS.Trim() + "|"); // VL_PIS
            sb.Append(regC501.COD_CTA + "|"); // COD_CTA

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C501
            this.contadorRegC501++;

            return sb;
        }



        /// <summary>
        /// This builds the COFINS counterpart of C501, using the same base-times-percentage rule.
        /// For example, valorItem 1000.00 at aliquotaCofins 7.60 gives 76.00.
        /// </summary>
        public StringBuilder GerarRegC505(decimal valorItem, decimal aliquotaCofins)
        {
            StringBuilder sb = new StringBuilder();

            RegC505 regC505 = new RegC505()
            {
                CST_COFINS = "50",
                VL_ITEM = valorItem.ToString("0.00"),
                NAT_BC_CRED = "04",
                VL_BC_COFINS = valorItem.ToString("0.00"),
                ALIQ_COFINS = aliquotaCofins.ToString("0.00"),                
                VL_COFINS = (valorItem * (aliquotaCofins / 100)).RoundDecimal(2).ToString("0.00"),
                COD_CTA = ""
            };

            sb.Append("|" + regC505.REG.Trim() + "|"); // REG
            sb.Append(regC505.CST_COFINS.Trim() + "|"); // CST_COFINS
            sb.Append(regC505.VL_ITEM.Trim() + "|"); // VL_ITEM
            sb.Append(regC505.NAT_BC_CRED.Trim() + "|"); // NAT_BC_CRED
            sb.Append(regC505.VL_BC_COFINS.Trim() + "|"); // VL_BC_COFINS
            sb.Append(regC505.ALIQ_COFINS.Trim() + "|"); // ALIQ_COFINS
            sb.Append(regC505.VL_COFINS.Trim() + "|"); // VL_COFINS
            sb.Append(regC505.COD_CTA + "|"); // COD_CTA

            // incremento contador de linhas do bloco C
            this.contadorBlocoC++;

            // incremento contador de linhas do REG C505
            this.contadorRegC505++;

            return sb;
        }



        /// <summary>
        /// The C990 line counts itself. Both counters are incremented before QTD_LIN_C is read, so
        /// the total includes this closing line. For example, C001, C010, one C100, two C170 and
        /// C990 give QTD_LIN_C = 6. Moving these increments below the RegC990 initializer would
        /// report one line fewer.
        /// </summary>
        public StringBuilder GerarRegC990()
        {
            // colocar aqui porque a 990 é a última linha
            this.contadorBlocoC++;

            // colocar aqui porque a 990 é a última linha
            this.contadorRegC990++;

            StringBuilder sb = new StringBuilder();

            RegC990 regC990 = new RegC990()
            {
                QTD_LIN_C = this.contadorBlocoC.ToString(),
            };

            sb.Append("|" + regC990.REG.Trim() + "|"); // REG
            sb.Append(regC990.QTD_LIN_C + "|"); // QTD_LIN_C

            return sb;
        }


    }
}
