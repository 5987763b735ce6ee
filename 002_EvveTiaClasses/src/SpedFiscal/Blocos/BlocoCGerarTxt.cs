using EvveTia.Classes.Cat52;
using EvveTia.Classes.Config;
using EvveTia.Classes.Notas;
using EvveTia.Classes.SpedFiscal.Registros.BlocoC;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    /// <summary>
    /// Instances are stateful: the counters only grow and are never reset, so use a new instance
    /// per file.
    /// </summary>
    public class BlocoCGerarTxt
    {
        private long contadorBlocoC = 0;
        private long contadorRegC001 = 0;
        private long contadorRegC100 = 0;
        private long contadorRegC110 = 0;
        private long contadorRegC140 = 0;
        private long contadorRegC141 = 0;
        private long contadorRegC170 = 0;
        private long contadorRegC190 = 0;
        private long contadorRegC195 = 0;
        private long contadorRegC197 = 0;
        private long contadorRegC400 = 0;
        private long contadorRegC405 = 0;
        private long contadorRegC420 = 0;
        private long contadorRegC460 = 0;
        private long contadorRegoC470 = 0;
        private long contadorRegC490 = 0;
        private long contadorRegC990 = 0;

        public long ContadorBlocoC
        {
            get { return contadorBlocoC; }
        }

        public long ContadorRegistroC001
        {
            get { return contadorRegC001; }
        }

        public long ContadorRegistroC100
        {
            get { return contadorRegC100; }
        }

        public long ContadorRegistroC110
        {
            get { return contadorRegC110; }
        }

        public long ContadorRegistroC140
        {
            get { return contadorRegC140; }
        }

        public long ContadorRegistroC141
        {
            get { return contadorRegC141; }
        }

        public long ContadorRegistroC170
        {
            get { return contadorRegC170; }
        }

        public long ContadorRegistroC190
        {
            get { return contadorRegC190; }
        }

        public long ContadorRegistroC195
        {
            get { return contadorRegC195; }
        }

        public long ContadorRegistroC197
        {
            get { return contadorRegC197; }
        }

        public long ContadorRegistroC400
        {
            get { return contadorRegC400; }
        }

        public long ContadorRegistroC405
        {
            get { return contadorRegC405; }
        }

        public long ContadorRegistroC420
        {
            get { return contadorRegC420; }
        }

        public long ContadorRegistroC460
        {
            get { return contadorRegC460; }
        }

        public long ContadorRegistroC470
        {
            get { return contadorRegoC470; }
        }

        public long ContadorRegistroC490
        {
            get { return contadorRegC490; }
        }

        public long ContadorRegistroC990
        {
            get { return contadorRegC990; }
        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELO 55)
        /// INFORMACOES SOBRE NOTAS FISCAIS (MODELO 55)
        /// </summary>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC001()
        {
            StringBuilder txtFile = new StringBuilder();
            var registro = new RegC001()
            {
                //|C001|0|
                //+++++ FROM SPED DOCUMENTATION +++++
                //Texto fixo contendo “0” – Bloco sem
                //informações | Ocorrência 1:1
                //+++++++++++++++++++++++++++++++++++
                IND_MOV = "0" //informar o Bloco sem informações
            };

            //|C001|
            //GRAVAR CAMPO 0 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 [IND_MOV]
            txtFile.Append(registro.IND_MOV + "|");

            // Every generator bumps the block total and its own register counter. C990 reports the
            // block total, so a line built here but not written to the file still counts.
            this.contadorBlocoC++;
            this.contadorRegC001++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELO 55)
        /// INFORMACOES SOBRE NOTAS FISCAIS (MODELO 55)
        /// </summary>
        /// <param name="notaCab">NOTA CABEÇALHO OBJETO DO TIPO NFBASECAB</param>
        /// <param name="zerarValor">SE O PARAMETRO FOR TRUE ZERA CAMPOS DE VALOR</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC100(NFBaseCab notaCab, bool zerarValor)
        {

            String dataEmissao = String.Empty;
            String dataLanc = String.Empty;
            String valorBCIcms = String.Empty;
            String valorIcms = String.Empty;
            // Only situations 00, 01, 06, 07 and 08 carry participant, dates and values. Any other
            // code, such as a cancelled one, leaves those C100 fields empty.
            List<String> lstSitValorIcms = new List<string> { "00", "01", "06", "07", "08" };

            /*
             * Descrição dos situações das notas (REG C100) * https://www.fiscoerp.com.br/suporte/sintegra-e-sped/sped-fiscal/manual-tecnico/decodificacao/tabelas-sped-fiscal/tabela-situacoes-notas-mod-1/
             * Código	 / Descrição *
                00 ;       Documento Regular *
                01 ;       Escrituração Extemporânea de Documento Regular *
                02 ;       Documento Cancelado *
                03 ;       Escrituração Extemporânea de Documento Cancelado *
                04 ;       NFe, NFe-SB, NFC-e ou NFC-e-SB denegada *
                05 ;       NFe, NFe-SB, NFC-e ou NFC-e-SB - Numeração inutilizada *
                06 ;       Documento Fiscal Complementar *
                07 ;       Escrituração Extemporânea de Documento Complementar *
                08 ;       Documento Fiscal Emitido com Base em Regime Especial – NF Conjugada *
                09 ;       Documento Fiscal Avulso. Combustíveis – Emissão pela SEFAZ. *
             */
            if ((notaCab.CodSituacaoNF == "00") || (notaCab.CodSituacaoNF == "06") || (notaCab.CodSituacaoNF == "08"))
            {
                // Only codes 00, 06 and 08 use the posting date for DT_E_S. Every other code
                // repeats the emission date, although codes outside lstSitValorIcms blank both
                // dates later anyway.
                dataEmissao = notaCab.DataEmissao.ToString("ddMMyyyy");
                dataLanc = notaCab.DataLanc.ToString("ddMMyyyy");
            }
            else //NOTAS CANCELADAS
            {
                dataEmissao = notaCab.DataEmissao.ToString("ddMMyyyy");
                dataLanc = notaCab.DataEmissao.ToString("ddMMyyyy");
            }

            // Entries under RegimeTrib 1 always report a zero ICMS base and value, whatever the
            // situation code, even when it would otherwise blank them.
            if (notaCab.RegimeTrib == 1 && notaCab.TipoOperacao == "0")
            {
                valorBCIcms = "0,00";
                valorIcms = "0,00";
            }
            else
            {
                valorBCIcms = (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? notaCab.ValorBCIcms.ToString("0.00") : "");
                valorIcms = (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? notaCab.ValorIcms.ToString("0.00") : "");
            }

            StringBuilder txtFile = new StringBuilder();
            var registro = new RegC100()
            {
                //|C100|
                //+++++ FROM SPED DOCUMENTATION +++++
                //Indicador do tipo de operação: | N | C | – | 0- Entrada; 1- Saída | 
                IND_OPER = notaCab.TipoOperacao,
                //Indicador do emitente do documento fiscal | N | – | 0- Emissão própria; 1- Terceiros | 
                IND_EMIT = notaCab.IndicadorEmitenteNF,
                //Código do participante (campo 02 do Registro 0150): 
                COD_PART = (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? notaCab.CNPJCPF : ""),
                //Código do modelo do documento fiscal, conforme a Tabela 4.1.1 | N | – | Preencher com “55” | 
                COD_MOD = notaCab.ModeloNF,
                //Código da situação do documento fiscal, conforme a Tabela 4.1.2 | N | – |
                COD_SIT = notaCab.CodSituacaoNF,
                //Série do documento fiscal | C | 003 | Série do documento fiscal
                SER = notaCab.SerieNF,
                //Tamanho válido de 1 a 9
                NUM_DOC = String.Format("{0:000000000}", Convert.ToInt64(notaCab.NumNF)),
                //Chave da Nota Fiscal Eletrônica | C | 044 | Chave de acesso da NF-e, para documentos
                //emitidos por optantes pela NF-e
                CHV_NFE = notaCab.ChaveNFE,
                //Data da emissão do documento fiscal | N | 008 | – 
                DT_DOC = (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? dataEmissao : ""),
                //Data da entrada ou da saída | N | 008 | Data da entrada no estabelecimento ou
                //da saída do estabelecimento.
                DT_E_S = (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? dataLanc : ""),
                //Valor total do documento fiscal | N | - | * 1
                VL_DOC = (zerarValor ? "0,00" :
                          (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? (notaCab.TotalNF + notaCab.ValorFCP).ToString("0.00") : "")),
                //Indicador do pagamento | N | – | 0- à vista; 1- a prazo; 3- sem pagamento | 
                IND_PGTO = (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "1" : ""),
                //Valor total do desconto | N | - | - 
                VL_DESC = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                //Abatimento não tributado e não comercial (Ex. Desconto Zona Franca de Manaus). |   |
                VL_ABAT_NT = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                //Valor total das mercadorias constantes no documento | N | - | - 
                VL_MERC = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? notaCab.TotalNF.ToString("0.00") : "")),
                //Indicador do tipo do frete; 0- Por conta de terceiros; 1- Por conta do emitente; 2- Por conta do destinatário; 9- Sem cobrança de frete;  Obs.: Não existe mais a opção 3 – Por conta do destinatário – próprio veículo
                IND_FRT = (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "1" : ""),
                //Valor do frete | N | - | Não serão aceitos valores negativos. Valor 0(zero) somente
                //será aceito nos CST(s) : 50, 53, 150 e 153
                VL_FRT = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                VL_SEG = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                VL_OUT_DA = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                VL_BC_ICMS = (zerarValor ? "0,00" : valorBCIcms),
                VL_ICMS = (zerarValor ? "0,00" : valorIcms),
                VL_BC_ICMS_ST = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? notaCab.ValorBCSubstTrib.ToString("0.00") : "")),
                VL_ICMS_ST = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? notaCab.ValorIcmsSubstTrib.ToString("0.00") : "")),
                VL_IPI = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? notaCab.ValorIpi.ToString("0.00") : "")),
                VL_PIS = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                VL_COFINS = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                VL_PIS_ST = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : "")),
                VL_COFINS_ST = (zerarValor ? "0,00" : (lstSitValorIcms.Contains(notaCab.CodSituacaoNF) ? "0,00" : ""))
            };


            // Model 65 notes clear the participant and the ST, IPI, PIS and COFINS fields after
            // construction, overriding zerarValor and the situation-code rule for those fields.
            if (notaCab.ModeloNF == "65")
            {
                registro.COD_PART = string.Empty;
                registro.VL_BC_ICMS_ST = string.Empty;
                registro.VL_ICMS_ST = string.Empty;
                registro.VL_IPI = string.Empty;
                registro.VL_PIS = string.Empty;
                registro.VL_COFINS = string.Empty;
                registro.VL_PIS_ST = string.Empty;
                registro.VL_COFINS_ST = string.Empty;
            }
            /*
             Tabela 4.3.1 – Códigos da Situação do Documento Fiscal (Campo 06 do registro C100 e Campo 09 do registro C800)
            Emissão própria
            00- Documento regular 
            01- Documento regular extemporâneo 
            02- Documento cancelado 
            03- Documento cancelado extemporâneo
            Emissão de terceiros
            04- NF-e ou CT-e denegado 
            05- NF-e ou CT-e, emissão de terceiros, inutilizada 
            06- Documento Fiscal Complementar 
            07- Documento Fiscal Complementar extemporâneo. 
            08- Documento Fiscal emitido com base em Regime Especial ou Norma Específica
            A opção "01-Documento regular extemporâneo" somente é permitida quando a situação anterior do documento for "00-Documento Regular" 
            e informa a entrada efetiva no estabelecimento da mercadoria sujeita ao registro de entrada ou ainda a prestação de serviço de 
            transporte efetivamente ocorrida 
            * Acesso em: https://www.fiscoerp.com.br/suporte/sintegra-e-sped/sped-fiscal/manual-tecnico/decodificacao/tabelas-sped-fiscal/tabela-situacoes-notas-mod-1/
             */

            //|C100|
            //GRAVAR CAMPO 0 DO REG C100 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C100 [IND_OPER]
            txtFile.Append(registro.IND_OPER.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C100 [IND_EMIT]
            txtFile.Append(registro.IND_EMIT.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C100 [COD_PART]
            txtFile.Append(registro.COD_PART.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C100 [COD_MOD]
            txtFile.Append(registro.COD_MOD.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C100 [COD_SIT]
            txtFile.Append(registro.COD_SIT.Trim() + "|");
            //GRAVAR CAMPO 6 DO REG C100 [SER]
            txtFile.Append(registro.SER.Trim() + "|");
            //GRAVAR CAMPO 7 DO REG C100 [NUM_DOC]
            txtFile.Append(registro.NUM_DOC.Trim() + "|");
            //GRAVAR CAMPO 8 DO REG C100 [CHV_NFE]
            txtFile.Append(registro.CHV_NFE.Trim() + "|");
            //GRAVAR CAMPO 9 DO REG C100 [DT_DOC]
            txtFile.Append(registro.DT_DOC.Trim() + "|");
            //GRAVAR CAMPO 10 DO REG C100 [DT_E_S]
            txtFile.Append(registro.DT_E_S.Trim() + "|");
            //GRAVAR CAMPO 11 DO REG C100 [VL_DOC]
            txtFile.Append(registro.VL_DOC.Trim() + "|");
            //GRAVAR CAMPO 12 DO REG C100 [IND_PGTO]
            txtFile.Append(registro.IND_PGTO.Trim() + "|");
            //GRAVAR CAMPO 13 DO REG C100 [VL_DESC]
            txtFile.Append(registro.VL_DESC.Trim() + "|");
            //GRAVAR CAMPO 14 DO REG C100 [VL_ABAT_NT]
            txtFile.Append(registro.VL_ABAT_NT.Trim() + "|");
            //GRAVAR CAMPO 15 DO REG C100 [VL_MERC]
            txtFile.Append(registro.VL_MERC.Trim() + "|");
            //GRAVAR CAMPO 16 DO REG C100 [IND_FRT]
            txtFile.Append(registro.IND_FRT.Trim() + "|");
            //GRAVAR CAMPO 17 DO REG C100 [VL_FRT]
            txtFile.Append(registro.VL_FRT.Trim() + "|");
            //GRAVAR CAMPO 18 DO REG C100 [VL_SEG]
            txtFile.Append(registro.VL_SEG.Trim() + "|");
            //GRAVAR CAMPO 19 DO REG C100 [VL_OUT_DA]
            txtFile.Append(registro.VL_OUT_DA.Trim() + "|");
            //GRAVAR CAMPO 20 DO REG C100 [VL_BC_ICMS]
            txtFile.Append(registro.VL_BC_ICMS.Trim() + "|");
            //GRAVAR CAMPO 21 DO REG C100 [VL_ICMS]
            txtFile.Append(registro.VL_ICMS.Trim() + "|");
            //GRAVAR CAMPO 22 DO REG C100 [VL_BC_ICMS_ST]
            txtFile.Append(registro.VL_BC_ICMS_ST.Trim() + "|");
            //GRAVAR CAMPO 23 DO REG C100 [VL_ICMS_ST]
            txtFile.Append(registro.VL_ICMS_ST.Trim() + "|");
            //GRAVAR CAMPO 24 DO REG C100 [VL_IPI]
            txtFile.Append(registro.VL_IPI.Trim() + "|");
            //GRAVAR CAMPO 25 DO REG C100 [VL_PIS]
            txtFile.Append(registro.VL_PIS.Trim() + "|");
            //GRAVAR CAMPO 26 DO REG C100 [VL_COFINS]
            txtFile.Append(registro.VL_COFINS.Trim() + "|");
            //GRAVAR CAMPO 27 DO REG C100 [VL_PIS_ST]
            txtFile.Append(registro.VL_PIS_ST.Trim() + "|");
            //GRAVAR CAMPO 28 DO REG C100 [VL_COFINS_ST]
            txtFile.Append(registro.VL_COFINS_ST + "|");

            this.contadorBlocoC++;
            this.contadorRegC100++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELO 55)
        /// INFORMACOES SOBRE NOTAS FISCAIS (MODELO 55)
        /// </summary>
        /// <param name="codigoInfo">CODIGO DA INFORMACAO COMPLEMENTAR</param>
        /// <param name="descricaoComplementar">DESCRICAO COMPLEMENTAR</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC110(string codigoInfo, string descricaoComplementar)
        {

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC110()
            {
                //|C110|
                //+++++ FROM SPED DOCUMENTATION +++++
                //Código da tabela “informação complementar do documento fiscal” (preenchimento fixo no Convênio ICMS N 86/15), 
                //conforme a Tabela 3.5 | N | – | – 
                COD_INF = codigoInfo.ToUpper(),

                //Descrição complementar do(s) código(s) de ajuste(s) da apuração | C |  microempresa municipal, nos termos do 
                //artigo 3°, inciso IV, do Anexo Único do Ato COTEPE/ICMS nº 83/09.”; (Convênio 92/15)
                TXT_COMPL = (descricaoComplementar.ToUpper().Trim().Length > 0 ?
                            EvveTia.Classes.Config.Extension.Left(descricaoComplementar.ToUpper().Trim(), 200) :
                            "APROVEITAMENTO DE CREDITO DE ICMS SIMPLES NACIONAL,NOS TERMOS DO ARTIGO 23 DA LEI COMPLEMENTAR 123/2006")
            };

            //|C110|
            //GRAVAR CAMPO 0 DO REG C110 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C110 [COD_INF]
            txtFile.Append(registro.COD_INF.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C110 [TXT_COMPL]
            txtFile.Append(registro.TXT_COMPL.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC110++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELO 55)
        /// INFORMACOES SOBRE NOTAS FISCAIS (MODELO 55)
        /// </summary>
        /// <param name="numeroTitulo">NUMERO DO TITULO</param>
        /// <param name="quantidadeParcelas">QUANTIDADE DE PARCELAS CADASTRADAS NA VENDA</param>
        /// <param name="totalTitulo">TOTAL DO TITULO</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC140(string numeroTitulo, int quantidadeParcelas, decimal totalTitulo)
        {

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC140()
            {
                //|C140|
                //+++++ FROM SPED DOCUMENTATION +++++
                //Indicador do emitente do título: | N | – | 0- Emissão própria; 1- Terceiros | 
                IND_EMIT = "1",
                //Código da tabela “lançamento relativo a títulos por meio da NFe, CTe e OS”, conforme a Tabela 4.7.1 | N | - | 00- Cobrança simples; 01- Cobrança vinculada; 02- Cobrança caucionada; 03- Cobrança descontada; 04- Cobrança vendor | 
                IND_TIT = "00", //COBRANÇA SIMPLES
                //Descrição complementar do título | C | – | – 
                DESC_TIT = "BOLETO BANCARIO",
                //Número da duplicata | C | – | – 
                NUM_TIT = numeroTitulo,
                //documento fiscal | N | – | com a obrigatoriedade de geração do registro C141
                QTD_PARC = quantidadeParcelas.ToString(),
                //Valor do título de crédito | N | 19v,02 | – 
                VL_TIT = totalTitulo.ToString("0.00")
            };

            //|C140|
            //GRAVAR CAMPO 0 DO REG C140 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C140 [IND_EMIT]
            txtFile.Append(registro.IND_EMIT.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C140 [IND_TIT]
            txtFile.Append(registro.IND_TIT.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C140 [DESC_TIT]
            txtFile.Append(registro.DESC_TIT.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C140 [NUM_TIT]
            txtFile.Append(registro.NUM_TIT.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C140 [QTD_PARC]
            txtFile.Append(registro.QTD_PARC.Trim() + "|");
            //GRAVAR CAMPO 6 DO REG C140 [VL_TIT]
            txtFile.Append(registro.VL_TIT.Trim() + "|"); ;

            this.contadorBlocoC++;
            this.contadorRegC140++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELO 55)
        /// INFORMACOES SOBRE NOTAS FISCAIS (MODELO 55)
        /// </summary>
        /// <param name="numeroParcela">NUMERO SEQUENCIAL DA PARCELA</param>
        /// <param name="dataVencimento">DATA DE VENCIMENTO DA PARCELA</param>
        /// <param name="valorParcela">VALOR DA PARCELA</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC141(int numeroParcela, DateTime dataVencimento, decimal valorParcela)
        {
            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC141()
            {
                //|C141|
                //+++++ FROM SPED DOCUMENTATION +++++
                //Número sequencial da parcela a partir de 1 | N | – | Exemplo: 1, 2, 3, ... | 
                NUM_PARC = numeroParcela.ToString(),
                //Data de vencimento da parcela da duplicata | N | – | – 
                DT_VCTO = dataVencimento.ToString("ddMMyyyy"),
                //Valor da parcela da duplicata | N | 19v,02 | – 
                VL_PARC = valorParcela.ToString("0.00")
            };

            //|C141|
            //GRAVAR CAMPO 0 DO REG C141 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C141 [NUM_PARC]
            txtFile.Append(registro.NUM_PARC.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C141 [DT_VCTO]
            txtFile.Append(registro.DT_VCTO.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C141 [VL_PARC]
            txtFile.Append(registro.VL_PARC.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC141++;

            return txtFile;

        }

        /// <summary>
        /// ITENS DOS DOCUMENTOS FISCAIS
        /// </summary>
        /// <param name="notaItem">OBJETO CONTENDO ITENS DA NOTA</param>
        /// <param name="tipoOperacao">TIPO DE OPERACAO = 0 ENTRADA OU 1 SAIDA</param>
        /// <param name="regimeTrib">REGIME TRIBUTACAO</param>
        /// <param name="la">SE O PARAMETRO FOR TRUE NAO GRAVA ULTIMO PIPE</param>
        /// <param name="lucroReal">TRUE MUDA ALGUNS CAMPOS</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC170(NFBaseItens notaItem, string tipoOperacao, int regimeTrib, bool la, bool lucroReal = false)
        {
            StringBuilder txtFile = new StringBuilder();
            long numLancNota = notaItem.NumLanc;
            String valorBCIcms;
            String valorIcms;
            String aliquota;

            //AGORA, PARA ALGUMAS NOTAS (CSTs), O CAMPO 6 PODE NAO SER 0.
            if (regimeTrib == 1 && notaItem.TipoOperacao == "0")
            {
                valorBCIcms = "0,00";
                valorIcms = "0,00";
                aliquota = "0,00";
            }
            else
            {
                valorBCIcms = notaItem.ValorBCIcms.ToString("0.00");
                valorIcms = notaItem.ValorIcms.ToString("0.00");
                aliquota = notaItem.AliquotaIcms.ToString("0.00");
            }

            // Same rule as in C190: the caller's notaItem.CST is mutated to "00" when the CST 20
            // base equals the item total. The string passes through Extension.ToDecimal, so it
            // depends on that helper parsing the comma text that ToString("0.00") produces.
            if (notaItem.CST == "20" && Extension.ToDecimal(valorBCIcms) == (decimal)notaItem.TotalItem)
            {
                notaItem.CST = "00";
            }


            var registro = new RegC170()
            {

                //|C170|
                //+++++ FROM SPED DOCUMENTATION +++++
                //Número sequencial do item | N | 003 |35.1
                NUM_ITEM = String.Format("{0:000}", notaItem.SeqItem),
                //Código do item (campo 02 do Registro 0200) | C  |  35.2
                COD_ITEM = (notaItem.CodProduto).ToString(),
                //Descrição complementar do item como adotado no documento fiscal | C | – | 35.3
                DESCR_COMPL = notaItem.DescricaoProduto,
                //Quantidade do item | N | – | 35.4
                QTD = notaItem.Quantidade.ToString("0.00"),
                //Unidade do item (Campo 02 do registro 0190) | C | – | 35.5
                UNID = notaItem.UniComer,
                //Valor total do item (mercadorias ou serviços) | N | – | 35.6
                VL_ITEM = notaItem.TotalItem.ToString("0.00"),
                //Valor do desconto comercial | N | – | 35.7 | COLOCANDO SEMPRE 0 POIRQUE JÁ ENTRA NO ITEM E NÃO TEM RAZAO PARA COLOCAR 2 VEZES!!!!
                VL_DESC = "0,00",
                //Movimentação física do ITEM/PRODUTO: | N | 001 | 35.8
                //0- SIM
                //1- NÃO
                IND_MOV = "0",
                //Código da Situação Tributária referente ao ICMS, conforme a Tabela indicada no item 4.3.1 | C | 003 | 35.9
                CST_ICMS = (notaItem.CST.Length == 0 ? "000" : (Convert.ToInt32(notaItem.CST)).ToString("000")),
                //Código Fiscal de Operação e Prestação | N | 004 | 35.10
                CFOP = notaItem.CFOP,
                //Código da natureza da operação (Campo 02 do Registro 0400) | C | 010 | 35.11 | REQ. JA CADASTRADOS DO CFOP
                COD_NAT = notaItem.CFOP,
                //Valor da base de cálculo do ICMS | N | – | 35.12
                VL_BC_ICMS = valorBCIcms,
                //Alíquota do ICMS | N | – | 35.13
                ALIQ_ICMS = aliquota,
                //Valor do ICMS creditado/debitado | N | – | 35.14
                VL_ICMS = valorIcms,
                //Valor da base de cálculo referente à substituição tributária | N | – | 35.15
                VL_BC_ICMS_ST = notaItem.ValorBCSubstTrib.ToString("0.00"),
                //Alíquota do ICMS da substituição tributária na unidade da federação de destino | N | – | 35.16
                ALIQ_ST = notaItem.AliquotaIcmsSubstTrib.ToString("0.00"),
                //Valor do ICMS referente à substituição tributária | N | – | 35.17
                VL_ICMS_ST = notaItem.ValorIcmsSubstTrib.ToString("0.00"),
                //Indicador de período de apuração do IPI: | N | 001 | 35.18
                //0- Mensal; 1- Decendial
                IND_APUR = "0",
                //Código da Situação Tributária referente ao IPI, conforme a Tabela indicada no item 4.3.2. | C | 002 | 35.19
                //NOTA SAIDA = 52
                //NOTA ENTRADA = 02
                CST_IPI = (tipoOperacao == "0" ? "02" : "52"),
                //Código de enquadramento legal do IPI, conforme tabela indicada no item 4.5.3. | C | 003 | 35.20
                COD_ENQ = "",
                //Valor da base de cálculo do IPI | N | – | 35.21
                VL_BC_IPI = notaItem.IpiBaseCalculo.ToString("0.00"),
                //Alíquota do IPI | N | – | 35.22
                ALIQ_IPI = notaItem.IpiAliquota.ToString("0.00"),
                //Valor do IPI creditado/debitado | N | – | 35.23
                VL_IPI = notaItem.IpiValor.ToString("0.00"),
                //Código da Situação Tributária referente ao PIS, conforme a Tabela indicada no item 4.3.3. | C | 002 | 35.24
                //CST 70 - OPERAÇÃO DE AQUISIÇÃO COM ISENÇÃO
                CST_PIS = (lucroReal ? "50" : (tipoOperacao == "0" ? "70" : "07")),
                //Valor da base de cálculo do PIS | N | – | 35.25
                VL_BC_PIS = (lucroReal ? notaItem.PisBaseCalculo.ToString("0.00") : "0,00"),
                //Alíquota do PIS (em percentual) |  |
                ALIQ_PISP = (lucroReal ? notaItem.PisAliquota.ToString("0.00") : "0,00"),
                QUANT_BC_PIS = (lucroReal ? notaItem.Quantidade.ToString("0.00") : "0,00"),
                //Alíquota do PIS (em reais) | N | – | 35.26
                ALIQ_PIS = (lucroReal ? notaItem.PisAliquota.ToString("0.00") : "0,00"),
                //Valor do PIS | N | – | 35.27
                VL_PIS = (lucroReal ? notaItem.PisValor.ToString("0.00") : "0,00"),
                //Código da Situação Tributária referente ao COFINS, conforme a Tabela indicada no item 4.3.4. | C | 002 | 35.28
                CST_COFINS = (lucroReal ? "50" : (tipoOperacao == "0" ? "70" : "07")),
                //Valor da base de cálculo da COFINS | N | – | 35.29
                VL_BC_COFINS = (lucroReal ? notaItem.CofinsBaseCalculo.ToString("0.00") : "0,00"),
                //Alíquota do COFINS (em percentual) | N | – | 35.30
                ALIQ_COFINSP = (lucroReal ? notaItem.CofinsAliquota.ToString("0.00") : "0,00"),
                QUANT_BC_COFINS = (lucroReal ? notaItem.Quantidade.ToString("0.00") : "0,00"),
                //Alíquota do COFINS (em reais) | N | – | 35.31
                ALIQ_COFINS = (lucroReal ? notaItem.CofinsAliquota.ToString("0.00") : "0,00"),
                //Valor da COFINS | N | – | 35.32
                VL_COFINS = (lucroReal ? notaItem.CofinsValor.ToString("0.00") : "0,00"),
                //Código da conta analítica contábil debitada/creditada | N | – | 35.33
                COD_CTA = "0,00",
                VL_ABAT_NT = (notaItem.CodSituacaoNF.Length > 0 ? "0,00" : "")
            };

            //|C170|
            //GRAVAR CAMPO 0 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 [NUM_ITEM]
            txtFile.Append(registro.NUM_ITEM.Trim() + "|");
            //GRAVAR CAMPO 2 [COD_ITEM]
            txtFile.Append(registro.COD_ITEM.Trim() + "|");
            //GRAVAR CAMPO 3 ['DESCR_COMPL']
            txtFile.Append(registro.DESCR_COMPL.Trim() + "|");
            //GRAVAR CAMPO 4 [QTD]
            txtFile.Append(registro.QTD.Trim() + "|");
            //GRAVAR CAMPO 5 [UNID]
            txtFile.Append(registro.UNID.Trim() + "|");
            //GRAVAR CAMPO 6 [VL_ITEM]
            txtFile.Append(registro.VL_ITEM.Trim() + "|");
            //GRAVAR CAMPO 7 [VL_DESC]
            txtFile.Append(registro.VL_DESC.Trim() + "|");
            //GRAVAR CAMPO 8 [IND_MOV]
            txtFile.Append(registro.IND_MOV.Trim() + "|");
            //GRAVAR CAMPO 9 [CST_ICMS]
            txtFile.Append(registro.CST_ICMS.Trim() + "|");
            //GRAVAR CAMPO 10 [CFOP]
            txtFile.Append(registro.CFOP.Trim() + "|");
            //GRAVAR CAMPO 11 [COD_NAT]
            txtFile.Append(registro.COD_NAT.Trim() + "|");
            //GRAVAR CAMPO 12 [VL_BC_ICMS]
            txtFile.Append(registro.VL_BC_ICMS.Trim() + "|");
            //GRAVAR CAMPO 13 [ALIQ_ICMS]
            txtFile.Append(registro.ALIQ_ICMS.Trim() + "|");
            //GRAVAR CAMPO 14 [VL_ICMS]
            txtFile.Append(registro.VL_ICMS.Trim() + "|");
            //GRAVAR CAMPO 15 [VL_BC_ICMS_ST]
            txtFile.Append(registro.VL_BC_ICMS_ST.Trim() + "|");
            //GRAVAR CAMPO 16 [ALIQ_ST]
            txtFile.Append(registro.ALIQ_ST.Trim() + "|");
            //GRAVAR CAMPO 17 [VL_ICMS_ST]
            txtFile.Append(registro.VL_ICMS_ST.Trim() + "|");
            //GRAVAR CAMPO 18 [IND_APUR]
            txtFile.Append(registro.IND_APUR.Trim() + "|");
            //GRAVAR CAMPO 19 [CST_IPI]
            txtFile.Append(registro.CST_IPI.Trim() + "|");
            //GRAVAR CAMPO 20 [COD_ENQ]
            txtFile.Append(registro.COD_ENQ.Trim() + "|");
            //GRAVAR CAMPO 21 [VL_BC_IPI]
            txtFile.Append(registro.VL_BC_IPI.Trim() + "|");
            //GRAVAR CAMPO 22 [ALIQ_IPI]
            txtFile.Append(registro.ALIQ_IPI.Trim() + "|");
            //GRAVAR CAMPO 23 [VL_IPI]
            txtFile.Append(registro.VL_IPI.Trim() + "|");
            //GRAVAR CAMPO 24 [CST_PIS]
            txtFile.Append(registro.CST_PIS.Trim() + "|");
            //GRAVAR CAMPO 25 [VL_BC_PIS]
            txtFile.Append(registro.VL_BC_PIS.Trim() + "|");
            //GRAVAR CAMPO 26 [ALIQ_PISP]
            txtFile.Append(registro.ALIQ_PISP.Trim() + "|");
            //GRAVAR CAMPO 27 [QUANT_BC_PIS]
            txtFile.Append(registro.QUANT_BC_PIS.Trim() + "|");
            //GRAVAR CAMPO 28 [ALIQ_PIS]
            txtFile.Append(registro.ALIQ_PIS.Trim() + "|");
            //GRAVAR CAMPO 29 [VL_PIS]
            txtFile.Append(registro.VL_PIS.Trim() + "|");
            //GRAVAR CAMPO 30 [CST_COFINS]
            txtFile.Append(registro.CST_COFINS.Trim() + "|");
            //GRAVAR CAMPO 31 [VL_BC_COFINS]
            txtFile.Append(registro.VL_BC_COFINS.Trim() + "|");
            //GRAVAR CAMPO 32 [ALIQ_COFINSP]
            txtFile.Append(registro.ALIQ_COFINSP.Trim() + "|");
            //GRAVAR CAMPO 33 [QUANT_BC_COFINS]
            txtFile.Append(registro.QUANT_BC_COFINS.Trim() + "|");
            //GRAVAR CAMPO 34 [ALIQ_COFINS]
            txtFile.Append(registro.ALIQ_COFINS.Trim() + "|");
            //GRAVAR CAMPO 35 [VL_COFINS]
            txtFile.Append(registro.VL_COFINS.Trim() + "|");
            //GRAVAR CAMPO 36 [COD_CTA]
            txtFile.Append(registro.COD_CTA + "|");

            // When la is true the line ends after COD_CTA and has 37 fields instead of 38, so the
            // caller chooses the layout variant.
            if (la != true)
            {
                //GRAVAR CAMPO 37 [VL_ABAT_NT]
                txtFile.Append(registro.VL_ABAT_NT + "|");
            }

            this.contadorBlocoC++;
            this.contadorRegC170++;

            return txtFile;

        }

        /// <summary>
        /// ITENS DOS DOCUMENTOS FISCAIS
        /// </summary>
        /// <param name="notaItem">OBJETO CONTENDO ITENS DA NOTA</param>
        /// <param name="regimeTrib">PARAMETRO REGIMETRIB</param>
        /// <param name="tipoOperacao">PARAMETRO TIPOOPERACAO</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC190(NFBaseItens notaItem, int regimeTrib, string tipoOperacao)
            {
            String valorBCIcms = string.Empty;
            String valorIcms = string.Empty;
            String aliquota = string.Empty;
            String valorRedBC_lei = "0,00";

            //AGORA, PARA ALGUMAS NOTAS (CSTs), O CAMPO 05 DO REGISTRO C190 PODE NAO SER 0.
            if (regimeTrib == 1 && tipoOperacao == "0")
            {
                valorBCIcms = "0,00";
                valorIcms = "0,00";
                aliquota = "0,00";
            }
            else
            {
                valorBCIcms = notaItem.ValorBCIcms.ToString("0.00");
                valorIcms = notaItem.ValorIcms.ToString("0.00");
                aliquota = notaItem.AliquotaIcms.ToString("0.00");
            }

            // This changes the caller's item. When the CST 20 base equals the item total there is
            // no reduction, so it is reported as CST 00, and later users of the same notaItem see
            // "00". The comparison uses valorBCIcms after the regime override, so an entry under
            // RegimeTrib 1 compares 0 with the total.
            if (notaItem.CST == "20" && Extension.ToDecimal(valorBCIcms) == (decimal)notaItem.TotalItem)
            {
                notaItem.CST = "00";
            }

            StringBuilder txtFile = new StringBuilder();

                // A reduction is computed only when the item total or the product value exceeds
                // the ICMS base. The base is taken from TotalItem, falling back to ValorProd when
                // TotalItem is zero. Example: TotalItem 100 and ValorBCIcms 60 give "40,00". When
                // ValorBCIcms is zero the reduction stays "0,00".
                if (notaItem.TotalItem > notaItem.ValorBCIcms || notaItem.ValorProd > notaItem.ValorBCIcms)
                {
                    float valorCalcBCIcms = 0;

                    valorCalcBCIcms = (notaItem.TotalItem > 0 ? notaItem.TotalItem : notaItem.ValorProd / 1);

                    valorRedBC_lei = (notaItem.ValorBCIcms > 0 ? (valorCalcBCIcms - notaItem.ValorBCIcms).ToString("0.00") : "0,00");
                }

                // For CST 70 or 20 the reduction is replaced by TotalItem minus the ST ICMS value,
                // whatever the block above computed.
                if (DalviZa.Util.Extensoes.IN(notaItem.CST, new string[] { "70", "20" }))
                {
                    valorRedBC_lei = (notaItem.TotalItem - notaItem.ValorIcmsSubstTrib).ToString("0.00");
                }

                // A negative reduction is clamped to zero. For example, CST 20 with an ST value
                // larger than the item total would otherwise give a negative amount.
                if (Extension.ToDouble(valorRedBC_lei) < 0)
                {
                    valorRedBC_lei = "0,00";
                }

                var registro = new RegC190()
                {
                    //|C190|
                    //+++++ FROM SPED DOCUMENTATION +++++
                    //Código da Situação Tributária, conforme a Tabela indicada no item 4.3.1 | C | 003 |
                    CST_ICMS = (notaItem.CST.Length == 0 ? "000" : (Convert.ToInt32(notaItem.CST)).ToString("000")),
                    //Código Fiscal de Operação e Prestação | N | 004 |
                    CFOP = (notaItem.CFOP),
                    //Alíquota do ICMS | N | – |
                    ALIQ_ICMS = aliquota,
                    //Valor da operação na combinação de CST_ICMS, CFOP e alíquota do ICMS | N | – |
                    VL_OPR = (!DalviZa.Util.Extensoes.IN(notaItem.CFOP, new string[] { "5929", "6929" })
                            ? (notaItem.TotalItem == 0 ? (notaItem.TotalItem + notaItem.IpiValor + notaItem.ValorFCP).ToString("0.00") : (notaItem.TotalItem + notaItem.ValorFCP).ToString("0.00"))
                            : "0,00"),
                    //Valor da base de cálculo do ICMS na combinação de CST_ICMS, CFOP e alíquota do ICMS | N | – |
                    VL_BC_ICMS = !DalviZa.Util.Extensoes.IN(notaItem.CFOP, new string[] { "5929", "6929" }) ? valorBCIcms : "0,00",
                    //Valor do ICMS creditado/debitado na combinação de CST_ICMS, CFOP e alíquota do ICMS | N | – |
                    VL_ICMS = !DalviZa.Util.Extensoes.IN(notaItem.CFOP, new string[] { "5929", "6929" }) ? valorIcms : "0,00",
                    //Valor da base de cálculo referente à substituição tributária | N | – |
                    VL_BC_ICMS_ST = !DalviZa.Util.Extensoes.IN(notaItem.CFOP, new string[] { "5929", "6929" }) ? notaItem.ValorBCSubstTrib.ToString("0.00") : "0,00",
                    //Valor do ICMS retido por substituição tributária na combinação de CST_ICMS, CFOP e alíquota do ICMS | N | – |
                    VL_ICMS_ST = !DalviZa.Util.Extensoes.IN(notaItem.CFOP, new string[] { "5929", "6929" }) ? notaItem.ValorIcmsSubstTrib.ToString("0.00") : "0,00",
                    //Valor da parcela de redução de base de cálculo do ICMS na combinação de CST_ICMS, CFOP e alíquota do ICMS | N | – |
                    VL_RED_BC = !DalviZa.Util.Extensoes.IN(notaItem.CFOP, new string[] { "5929", "6929" }) ? valorRedBC_lei : "0,00",
                    VL_IPI = !DalviZa.Util.Extensoes.IN(notaItem.CFOP, new string[] { "5929", "6929" }) ? notaItem.IpiValor.ToString("0.00") : "0,00",
                    COD_OBS = ""

                };



                //|C190|
                registro.VL_RED_BC = DalviZa.Util.Extensoes.IN(notaItem.CST, new string[] { "70", "20" }) ? (Convert.ToDecimal(registro.VL_OPR) - Convert.ToDecimal(registro.VL_BC_ICMS)).ToString() : registro.VL_RED_BC;//GRAVAR CAMPO 0 [REG]
                // For CST 20 or 70 the VL_RED_BC computed above is overwritten here with VL_OPR minus
                // VL_BC_ICMS; other CSTs keep valorRedBC_lei. Example: VL_OPR "100,00" and VL_BC_ICMS
                // "60,00" give "40,00". Convert.ToDecimal uses the current culture, so these comma
                // strings only parse as expected under a culture whose decimal separator is a
                // comma. The result uses decimal.ToString() with no format, so it can carry more
                // or fewer than two decimals.
                txtFile.Append("|" + registro.REG.Trim() + "|");
                //GRAVAR CAMPO 1 [CST_ICMS]
                txtFile.Append(registro.CST_ICMS.Trim() + "|");
                //GRAVAR CAMPO 2 [CFOP]
                txtFile.Append(registro.CFOP.Trim() + "|");
                //GRAVAR CAMPO 3 [ALIQ_ICMS]
                txtFile.Append(registro.ALIQ_ICMS.Trim() + "|");
                //GRAVAR CAMPO 4 [VL_OPR]
                txtFile.Append(registro.VL_OPR.Trim() + "|");
                //GRAVAR CAMPO 5 [VL_BC_ICMS]
                txtFile.Append(registro.VL_BC_ICMS.Trim() + "|");
                //GRAVAR CAMPO 6 [VL_ICMS]
                txtFile.Append(registro.VL_ICMS.Trim() + "|");
                //GRAVAR CAMPO 7 [VL_BC_ICMS_ST]
                txtFile.Append(registro.VL_BC_ICMS_ST.Trim() + "|");
                //GRAVAR CAMPO 8 [VL_ICMS_ST]
                txtFile.Append(registro.VL_ICMS_ST.Trim() + "|");
                //GRAVAR CAMPO 9 [VL_RED_BC]
                txtFile.Append(registro.VL_RED_BC.Trim() + "|");
                //GRAVAR CAMPO 10 [VL_IPI]
                txtFile.Append(registro.VL_IPI.Trim() + "|");
                //GRAVAR CAMPO 11 [COD_OBS]
                txtFile.Append(registro.COD_OBS + "|");

                this.contadorBlocoC++;
                this.contadorRegC190++;

                return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELO 55)
        /// INFORMACOES SOBRE NOTAS FISCAIS (MODELO 55)
        /// </summary>
        /// <param name="codigoObs">CODIGO DE OBSERVACAO DO LANCAMENTO FISCAL</param>
        /// <param name="descricaoComplementar">DESCRICAO COMPLEMENTAR</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC195(String codigoObs, String descricaoComplementar)
        {

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC195()
            {
                //|C195|
                //+++++ FROM SPED DOCUMENTATION +++++
                //Código de observação do lançamento fiscal (campo 02 do Registro 0460) | C | – | – 
                COD_OBS = codigoObs.ToUpper(),

                //Descrição complementar do código de observação | C | – | – 
                TXT_COMPL = descricaoComplementar.ToUpper(),
            };

            //|C195|
            //GRAVAR CAMPO 0 DO REG C195 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C195 [COD_OBS]
            txtFile.Append(registro.COD_OBS.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C195 [TXT_COMPL]
            txtFile.Append(registro.TXT_COMPL.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC195++;

            return txtFile;

        }

        /// <summary>
        /// ITENS DOS DOCUMENTOS FISCAIS
        /// </summary>
        /// <param name="lstNfItens">LISTA CONTENDO ITENS DA NOTA</param>
        /// <param name="codigoAjuste">CODIGO DE AJUSTE</param>
        /// <param name="descricaoAjuste">DESCRICAO DO AJUSTE</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC197(List<NFBaseItens> lstNfItens, String codigoAjuste, String descricaoAjuste)
        {
            StringBuilder txtFile = new StringBuilder();

            // CALCULO PARA O REGISTRO C197
            decimal TtVlBCICMS = lstNfItens.Sum(l => (decimal)l.ValorBCIcms);
            decimal TtVlICMS = lstNfItens.Sum(l => (decimal)l.ValorIcms);
            decimal TtVlAlqICMS = lstNfItens.Min(l => (decimal)l.AliquotaIcms);

            var registro = new RegC197()
            {
                COD_AJ = codigoAjuste,
                DESCR_COMPL_AJ = descricaoAjuste,
                COD_ITEM = "",
                VL_BC_ICMS = TtVlBCICMS.ToString("0.00"),
                ALIQ_ICMS = TtVlAlqICMS.ToString("0.00"),
                VL_ICMS = TtVlICMS.ToString("0.00"),
                VL_OUTROS = "0,00"
            };

            //|C197|
            //GRAVAR CAMPO 0 DO REG C197 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C197 [COD_AJ]
            txtFile.Append(registro.COD_AJ.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C197 [DESCR_COMPL_AJ]
            txtFile.Append(registro.DESCR_COMPL_AJ.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C197 [COD_ITEM]
            txtFile.Append(registro.COD_ITEM.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C197 [VL_BC_ICMS]
            txtFile.Append(registro.VL_BC_ICMS.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C197 [ALIQ_ICMS]
            txtFile.Append(registro.ALIQ_ICMS.Trim() + "|");
            //GRAVAR CAMPO 6 DO REG C197 [VL_ICMS]
            txtFile.Append(registro.VL_ICMS.Trim() + "|");
            //GRAVAR CAMPO 7 DO REG C197 [VL_OUTROS]
            txtFile.Append(registro.VL_OUTROS.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC197++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELOS 2D E 2E)
        /// Contém os informações dos totalizadores parciais de redução Z (2D e 2E).  O registro C400 será gerado quando:
        /// a)	o meio de pagamento utilizado pelo adquirente for CUPOM FISCAL, RESUMO DE MOVIMENTO DIÁRIO (2D) ou CUPOM (2E) e documento modelo 20 ou 59
        /// </summary>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC400(Cat52RegE01 dadosEcf)
        {
            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC400()
            {
                COD_MOD = "2D",
                ECF_MOD = dadosEcf.Modelo,
                ECF_FAB = dadosEcf.NumFabricante,
                ECF_CX = dadosEcf.NumECF
            };

            //GRAVAR CAMPO 0 DO REG C400 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C400 [COD_MOD]
            txtFile.Append(registro.COD_MOD.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C400 [ECF_MOD]
            txtFile.Append(registro.ECF_MOD.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C400 [ECF_FAB]
            txtFile.Append(registro.ECF_FAB.Trim() + "|");
            //GRAVAR CAMPO4 DO REG C400 [ECF_CX]
            txtFile.Append(registro.ECF_CX.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC400++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELOS 2D E 2E)
        /// Contém os totalizadores parciais da Redução Z (2D e 2E).
        /// </summary>
        /// <param name="dadosReducaoZ">DADOS DA REDUCAO Z</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC405(Cat52RegE12 dadosReducaoZ)
        {

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC405()
            {
                DT_DOC = dadosReducaoZ.DataEmissao.ToString("ddMMyyyy"),
                CRO = String.Format("{0:000}", Convert.ToInt64(dadosReducaoZ.CRO)),
                CRZ = dadosReducaoZ.CRZ,
                NUM_COO_FIN = dadosReducaoZ.COO,
                GT_FIN = dadosReducaoZ.GTFinal.ToString("0.00"),
                VL_BRT = dadosReducaoZ.ValorVendaBruta.ToString("0.00"),
            };

            //|C405|
            //GRAVAR CAMPO 0 DO REG C405 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C405 [DT_DOC]
            txtFile.Append(registro.DT_DOC.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C405 [CRO]
            txtFile.Append(registro.CRO.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C405 [CRZ]
            txtFile.Append(registro.CRZ.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C405 [NUM_COO_FIN]
            txtFile.Append(registro.NUM_COO_FIN.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C405 [GT_FIN]
            txtFile.Append(registro.GT_FIN.Trim() + "|");
            //GRAVAR CAMPO 6 DO REG C405 [VL_BRT]
            txtFile.Append(registro.VL_BRT.Trim() + "|"); ;

            this.contadorBlocoC++;
            this.contadorRegC405++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELOS 2D E 2E)
        /// </summary>
        /// <param name="totalizadoresReducaoZ">TOTALIZADORES PARCIAIS DA REDUCAO Z</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC420(Cat52RegE13 totalizadoresReducaoZ)
        {

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC420()
            {
                COD_TOT_PAR = totalizadoresReducaoZ.CodTotalizador,
                VLR_ACUM_TOT = totalizadoresReducaoZ.ValorTotalizador.ToString("0.00"),
                NR_TOT = (totalizadoresReducaoZ.CodTotalizador.Length == 7 ? totalizadoresReducaoZ.CodTotalizador.Substring(0, 2) : ""),
                DESCR_NR_TOT = ""
            };

            //GRAVAR CAMPO 1 DO REG C420 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C420 [COD_TOT_PAR]
            txtFile.Append(registro.COD_TOT_PAR.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C420 [VLR_ACUM_TOT]
            txtFile.Append(registro.VLR_ACUM_TOT.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C420 [NR_TOT]
            txtFile.Append(registro.NR_TOT.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C420 [DESCR_NR_TOT]
            txtFile.Append(registro.DESCR_NR_TOT.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC420++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELOS 2D E 2E)
        /// </summary>
        /// <param name="cupomCab">CABECALHO DO CUPOM FISCAL</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC460(Cat52RegE14 cupomCab)
        {

            //VALIDAR CAMPO CPF/CNPJ
            var campoCpfCnpj = String.Empty;
            // The buyer document is kept only when it has 11 digits and passes the CPF check, or
            // 14 digits and passes the CNPJ check. Anything else, including null, is written
            // empty.
            if (cupomCab.CpfCnpj == null)
            {
                campoCpfCnpj = string.Empty;
            }
            else if (cupomCab.CpfCnpj.Length == 11)
            {
                var validadeCpf = Extension.ValidadeCpf(cupomCab.CpfCnpj);
                if (validadeCpf == true)
                {
                    campoCpfCnpj = cupomCab.CpfCnpj;
                }
                else
                {
                    campoCpfCnpj = string.Empty;
                }
            }
            else if (cupomCab.CpfCnpj.Length == 14)
            {
                bool validaCnpj = Extension.ValidadeCnpj(cupomCab.CpfCnpj);
                if (validaCnpj == true)
                {
                    campoCpfCnpj = cupomCab.CpfCnpj;
                }
                else
                {
                    campoCpfCnpj = string.Empty;
                }
            }
            else
            {
                campoCpfCnpj = string.Empty;
            }

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC460()
            {
                COD_MOD = "2D",
                COD_SIT = (cupomCab.Cancelado == "N" ? "00" : "02"),
                NUM_DOC = cupomCab.COO,
                DT_DOC = (cupomCab.Cancelado == "N" ? cupomCab.DataEmissao.ToString("ddMMyyyy") : ""),
                VL_DOC = (cupomCab.Cancelado == "N" ? cupomCab.ValorLiquido.ToString("0.00") : ""),
                VL_PIS = (cupomCab.Cancelado == "N" ? "0,00" : ""),
                VL_COFINS = (cupomCab.Cancelado == "N" ? "0,00" : ""),
                CPF_CNPJ = (cupomCab.Cancelado == "N" ? campoCpfCnpj : ""),
                NOM_ADQ = ""
            };

            //Tabela 4.11.2 – Códigos da Situação do Documento Fiscal (Campo 04 do Reg
            //00- Documento Regular
            //02- Documento Cancelado
            //04- Documento Fiscal Denegado
            //05- Documento Fiscal Numeração Inutilizada

            //CAMPO PERMITIDOS
            //COD_MOD
            //COD_SIT
            //NUM_DOC
            //DT_DOC
            //VL_DOC
            //VL_PIS
            //VL_COFINS
            //CPF_CNPJ
            //NOM_ADQ


            //|C460|
            //GRAVAR CAMPO 0 DO REG C460 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C460 [COD_MOD]
            txtFile.Append(registro.COD_MOD.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C460 [COD_SIT]
            txtFile.Append(registro.COD_SIT.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C460 [NUM_DOC]
            txtFile.Append(registro.NUM_DOC.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C460 [DT_DOC]
            txtFile.Append(registro.DT_DOC.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C460 [VL_DOC]
            txtFile.Append(registro.VL_DOC.Trim() + "|");
            //GRAVAR CAMPO 6 DO REG C460 [VL_PIS]
            txtFile.Append(registro.VL_PIS.Trim() + "|");
            //GRAVAR CAMPO 7 DO REG C460 [VL_COFINS]
            txtFile.Append(registro.VL_COFINS.Trim() + "|");
            //GRAVAR CAMPO 8 DO REG C460 [CPF_CNPJ]
            txtFile.Append(registro.CPF_CNPJ.Trim() + "|");
            //GRAVAR CAMPO 9 DO REG C460 [NOM_ADQ]
            txtFile.Append(registro.NOM_ADQ.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC460++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELOS 2D E 2E)
        /// </summary>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC470(Cat52RegE15 cupomItem)
        {

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC470()
            {
                COD_ITEM = cupomItem.CodProduto.ToString(),
                QTD = cupomItem.Quantidade.ToString("0.00"),
                QTD_CANC = Convert.ToInt32(cupomItem.QuantidadeCancelada).ToString(),
                UNID = cupomItem.EmbVendaTipo,
                VL_ITEM = cupomItem.ValorLiquido.ToString("0.00"),
                CST_ICMS = cupomItem.CstIcms,
                CFOP = cupomItem.CFOP,
                ALIQ_ICMS = cupomItem.AliquotaIcms.ToString("0.00"),
                VL_PIS = "0,00",
                VL_COFINS = "0,00"
            };


            //|C470|
            //GRAVAR CAMPO 0 DO REG C470 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C470 [COD_ITEM]
            txtFile.Append(registro.COD_ITEM.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C470 [QTD]
            txtFile.Append(registro.QTD.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C470 [QTD_CANC]
            txtFile.Append(registro.QTD_CANC.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C470 [UNID]
            txtFile.Append(registro.UNID.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C470 [VL_ITEM]
            txtFile.Append(registro.VL_ITEM.Trim() + "|");
            //GRAVAR CAMPO 6 DO REG C470 [CST_ICMS]
            txtFile.Append(registro.CST_ICMS.Trim() + "|");
            //GRAVAR CAMPO 7 DO REG C470 [CFOP]
            txtFile.Append(registro.CFOP.Trim() + "|");
            //GRAVAR CAMPO 8 DO REG C470 [ALIQ_ICMS]
            txtFile.Append(registro.ALIQ_ICMS.Trim() + "|");
            //GRAVAR CAMPO 9 DO REG C470 [VL_PIS]
            txtFile.Append(registro.VL_PIS.Trim() + "|");
            //GRAVAR CAMPO 10 DO REG C470 [VL_COFINS]
            txtFile.Append(registro.VL_COFINS.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegoC470++;

            return txtFile;

        }

        /// <summary>
        /// ABERTURA DO BLOCO C(NF MODELOS 2D E 2E)
        /// </summary>
        /// <param name="resumoCupomItem">RESUMO DOS ITENS DO CUPOM FISCAL</param>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC490(Cat52RegE15 resumoCupomItem)
        {

            StringBuilder txtFile = new StringBuilder();

            var registro = new RegC490()
            {
                CST_ICMS = resumoCupomItem.CstIcms,
                CFOP = resumoCupomItem.CFOP,
                ALIQ_ICMS = resumoCupomItem.AliquotaIcms.ToString("0.00"),
                VL_OPR = resumoCupomItem.ValorLiquido.ToString("0.00"),
                VL_BC_ICMS = (resumoCupomItem.ValorIcms == 0 ? "0,00" : resumoCupomItem.ValorLiquido.ToString("0.00")),
                VL_ICMS = resumoCupomItem.ValorIcms.ToString("0.00"),
                COD_OBS = ""
            };


            //|C490|
            //GRAVAR CAMPO 0 DO REG C490 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C490 [CST_ICMS]
            txtFile.Append(registro.CST_ICMS.Trim() + "|");
            //GRAVAR CAMPO 2 DO REG C490 [CFOP]
            txtFile.Append(registro.CFOP.Trim() + "|");
            //GRAVAR CAMPO 3 DO REG C490 [ALIQ_ICMS]
            txtFile.Append(registro.ALIQ_ICMS.Trim() + "|");
            //GRAVAR CAMPO 4 DO REG C490 [VL_OPR]
            txtFile.Append(registro.VL_OPR.Trim() + "|");
            //GRAVAR CAMPO 5 DO REG C490 [VL_BC_ICMS]
            txtFile.Append(registro.VL_BC_ICMS.Trim() + "|");
            //GRAVAR CAMPO 6 DO REG C490 [VL_ICMS]
            txtFile.Append(registro.VL_ICMS.Trim() + "|");
            //GRAVAR CAMPO 7 DO REG C490 [COD_OBS]
            txtFile.Append(registro.COD_OBS.Trim() + "|");

            this.contadorBlocoC++;
            this.contadorRegC490++;

            return txtFile;

        }

        /// <summary>
        /// ENCERRAMENTO DO BLOCO C (NF MODELOS 55, 2D E 2E)
        /// </summary>
        /// <returns>STRINGBUILDER COM VALORES SEPARADOS POR PIPE (|)</returns>
        public StringBuilder GerarRegC990()
        {

            // The counters are incremented before the register is built, unlike every other
            // method, because the closing line has to count itself in QTD_LIN_C.
            this.contadorBlocoC++;
            this.contadorRegC990++;

            StringBuilder txtFile = new StringBuilder();

            // QTD_LIN_C is read after this call's own increment, so the count includes the C990
            // line itself. Example: C001, one C100, two C170 and one C190 make 5 lines, and C990
            // then reports 6. All other C lines must be generated on this same instance before
            // this call, or they are missing from the total.
            var registro = new RegC990()
            {
                QTD_LIN_C = contadorBlocoC.ToString()
            };

            //|C990|
            //GRAVAR CAMPO 0 DO REG C990 [REG]
            txtFile.Append("|" + registro.REG.Trim() + "|");
            //GRAVAR CAMPO 1 DO REG C990 [QTD_LIN_C]
            txtFile.Append(registro.QTD_LIN_C + "|");

            return txtFile;

        }

    }

}
