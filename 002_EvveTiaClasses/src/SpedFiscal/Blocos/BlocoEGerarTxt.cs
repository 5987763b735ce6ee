/*
 * Formats the lines of block E in the pipe-delimited layout. Each Gerar method fills a register
 * object from fixed values or caller data, then appends the register code followed by every field,
 * each trimmed and followed by "|". Every method increments both the block total and its own
 * register counter. The counters live on the instance, so one instance should produce one block,
 * and GerarRegE990 must be called last. GerarRegE110 and GerarRegE116 read the dictionary built by
 * BlocoEDadosBd.SpedRegE110eE116ApuracaoIcms, and GerarRegE210 takes one per-state record from
 * SpedRegE200eE210IcmsSubstTributaria.
 */
using System.Collections.Generic;
using System.Text;
using EvveTia.Classes.SpedFiscal.Registros.BlocoE;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class BlocoEGerarTxt
    {
        /// <summary>
        /// Counts every block E line written so far, including E001 and E990; GerarRegE990 reports
        /// this value.
        /// </summary>
        private long contadorBlocoE = 0;
        /// <summary>
        /// Per-register counts, exposed read-only and never reset, so calling a method twice counts
        /// its register twice.
        /// </summary>
        private long contadorRegE001 = 0;
        private long contadorRegE100 = 0;
        private long contadorRegE110 = 0;
        private long contadorRegE116 = 0;
        private long contadorRegE200 = 0;
        private long contadorRegE210 = 0;
        private long contadorRegE250 = 0;
        private long contadorRegE990 = 0;

        public long ContadorBlocoE
        {
            get { return contadorBlocoE; }
        }

        public long ContadorRegistroE001
        {
            get { return contadorRegE001; }
        }

        public long ContadorRegistroE100
        {
            get { return contadorRegE100; }
        }

        public long ContadorRegistroE110
        {
            get { return contadorRegE110; }
        }

        public long ContadorRegistroE116
        {
            get { return contadorRegE116; }
        }

        public long ContadorRegistroE200
        {
            get { return contadorRegE200; }
        }

        public long ContadorRegistroE210
        {
            get { return contadorRegE210; }
        }

        public long ContadorRegistroE250
        {
            get { return contadorRegE250; }
        }

        public long ContadorRegistroE990
        {
            get { return contadorRegE990; }
        }

        public StringBuilder GerarRegE001()
        {
            StringBuilder stbRegistro = new StringBuilder();

            // IND_MOV is fixed at "0" here, unlike blocks D and G, which write "1".
            RegE001 lRegistro = new RegE001 {IND_MOV = "0"};

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.IND_MOV.Trim() + "|");

            contadorBlocoE++;
            contadorRegE001++;

            return stbRegistro;
        }

        /// <summary>
        /// Both dates arrive as preformatted strings and are written as given after trimming, so
        /// the caller decides their format.
        /// </summary>
        public StringBuilder GerarRegE100(string dataInicial, string dataFinal)
        {
            StringBuilder stbRegistro = new StringBuilder();

            RegE100 lRegistro = new RegE100
            {
                DT_INI = dataInicial,
                DT_FIN = dataFinal
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.DT_INI.Trim() + "|");
            stbRegistro.Append(lRegistro.DT_FIN.Trim() + "|");

            contadorBlocoE++;
            contadorRegE100++;

            return stbRegistro;
        }

        /// <summary>
        /// Requires every key from E110-02 through E110-15; a missing key throws
        /// KeyNotFoundException from the indexer. Values are copied as text in field order, so
        /// their number format comes from whoever built the dictionary.
        /// </summary>
        public StringBuilder GerarRegE110(Dictionary<string, string> dicRegE110)
        {
            StringBuilder stbRegistro = new StringBuilder();

            var lRegistro = new RegE110
            {
                VL_TOT_DEBITOS = dicRegE110["E110-02"],
                VL_AJ_DEBITOS = dicRegE110["E110-03"],
                VL_TOT_AJ_DEBITOS = dicRegE110["E110-04"],
                VL_ESTORNOS_CRED = dicRegE110["E110-05"],
                VL_TOT_CREDITOS = dicRegE110["E110-06"],
                VL_AJ_CREDITOS = dicRegE110["E110-07"],
                VL_TOT_AJ_CREDITOS = dicRegE110["E110-08"],
                VL_ESTORNOS_DEB = dicRegE110["E110-09"],
                VL_SLD_CREDOR_ANT = dicRegE110["E110-10"],
                VL_SLD_APURADO = dicRegE110["E110-11"],
                VL_TOT_DED = dicRegE110["E110-12"],
                VL_ICMS_RECOLHER = dicRegE110["E110-13"],
                VL_SLD_CREDOR_TRANSPORTAR = dicRegE110["E110-14"],
                DEB_ESP = dicRegE110["E110-15"]
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_TOT_DEBITOS.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_AJ_DEBITOS.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_TOT_AJ_DEBITOS.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_ESTORNOS_CRED.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_TOT_CREDITOS.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_AJ_CREDITOS.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_TOT_AJ_CREDITOS.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_ESTORNOS_DEB.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_SLD_CREDOR_ANT.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_SLD_APURADO.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_TOT_DED.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_ICMS_RECOLHER.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_SLD_CREDOR_TRANSPORTAR.Trim() + "|");
            stbRegistro.Append(lRegistro.DEB_ESP.Trim() + "|");

            contadorBlocoE++;
            contadorRegE110++;

            return stbRegistro;
        }

        /// <summary>
        /// Reads E116-03, E116-04 and E116-10 from the dictionary; all other fields are fixed or
        /// derived from the tax type.
        /// </summary>
        public StringBuilder GerarRegE116(Dictionary<string, string> dicRegE116, TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            StringBuilder stbRegistro = new StringBuilder();

            // COD_REC depends only on the tax type: Normal gives "108" and every other value gives
            // "11312". TXT_COMPL is empty, so the line has two pipes in a row before MES_REF.
            RegE116 lRegistro = new RegE116
            {
                COD_OR = "000",
                VL_OR = dicRegE116["E116-03"],
                DT_VCTO = dicRegE116["E116-04"],
                COD_REC = (tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "108" : "11312"),
                NUM_PROC = "1",
                IND_PROC = "0",
                PROC = "NAO INFORMADO",
                TXT_COMPL = "", 
                MES_REF = dicRegE116["E116-10"], 
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.COD_OR.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_OR.Trim() + "|");
            stbRegistro.Append(lRegistro.DT_VCTO.Trim() + "|");
            stbRegistro.Append(lRegistro.COD_REC.Trim() + "|");
            stbRegistro.Append(lRegistro.NUM_PROC.Trim() + "|");
            stbRegistro.Append(lRegistro.IND_PROC.Trim() + "|");
            stbRegistro.Append(lRegistro.PROC.Trim() + "|");
            stbRegistro.Append(lRegistro.TXT_COMPL.Trim() + "|");
            stbRegistro.Append(lRegistro.MES_REF.Trim() + "|");

            contadorBlocoE++;
            contadorRegE116++;

            return stbRegistro;
        }

        /// <summary>
        /// Writes the state and the period bounds as given. The Uf value comes from the UF of a
        /// SpedRegE200eE210 record.
        /// </summary>
        public StringBuilder GerarRegE200(string Uf, string dataInicial, string dataFinal)
        {
            StringBuilder stbRegistro = new StringBuilder();

            RegE200 lRegistro = new RegE200
            {
                UF = Uf,
                DT_INI = dataInicial,
                DT_FIN = dataFinal
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.UF.Trim() + "|");
            stbRegistro.Append(lRegistro.DT_INI.Trim() + "|");
            stbRegistro.Append(lRegistro.DT_FIN.Trim() + "|");

            contadorBlocoE++;
            contadorRegE200++;

            return stbRegistro;
        }

        /// <summary>
        /// Purchase substitution tax goes to other credits and sales substitution tax goes to
        /// retention. The difference is reported as owed or as credit carried forward; every other amount
        /// is fixed at zero.
        /// </summary>
        public StringBuilder GerarRegE210(SpedRegE200eE210 registro)
        {
            // Worked cases: entries 100 with exits 150 give VL_ICMS_RECOL_ST 50.00 and
            // VL_SLD_CRED_ST_TRAN 0,00. Entries 150 with exits 100 give 0,00 and 50.00. Equal
            // amounts give 0,00 and a formatted zero. When ValorSubstTrib is zero, both balance
            // fields are "0,00" whatever the retention, because both tests require a positive
            // ValorSubstTrib.
            StringBuilder stbRegistro = new StringBuilder();

            RegE210 lRegistro = new RegE210
            {
                IND_MOV_ST = "0",
                VL_SLD_CRED_ANT_ST = "0,00",
                VL_DEVOL_ST = "0,00",
                VL_RESSARC_ST = "0,00",
                VL_OUT_CRED_ST = registro.ValorSubstTrib.ToString("0.00"),
                VL_AJ_CREDITOS_ST = "0,00",
                VL_RETENCAO_ST = registro.ValorRetSubstTrib.ToString("0.00"),
                VL_OUT_DEB_ST = "0,00",
                VL_AJ_DEBITOS_ST = "0,00",
                VL_SLD_DEV_ANT_ST = "0,00",
                VL_DEDUCOES_ST = "0,00",
                VL_ICMS_RECOL_ST = (registro.ValorSubstTrib > 0 && registro.ValorRetSubstTrib > registro.ValorSubstTrib ? (registro.ValorRetSubstTrib - registro.ValorSubstTrib).ToString("0.00") : "0,00"),
                VL_SLD_CRED_ST_TRAN = (registro.ValorSubstTrib > 0 && registro.ValorSubstTrib >= registro.ValorRetSubstTrib ? (registro.ValorSubstTrib - registro.ValorRetSubstTrib).ToString("0.00") : "0,00"),
                DEB_ESP_ST = "0,00"               
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.IND_MOV_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_SLD_CRED_ANT_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_DEVOL_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_RESSARC_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_OUT_CRED_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_AJ_CREDITOS_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_RETENCAO_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_OUT_DEB_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_AJ_DEBITOS_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_SLD_DEV_ANT_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_DEDUCOES_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_ICMS_RECOL_ST.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_SLD_CRED_ST_TRAN.Trim() + "|");
            stbRegistro.Append(lRegistro.DEB_ESP_ST.Trim() + "|");

            contadorBlocoE++;
            contadorRegE210++;

            return stbRegistro;
        }

        /// <summary>
        /// Every field except the due date and reference period is fixed, including a VL_OR of
        /// "0,00", so this line never carries an amount.
        /// </summary>
        public StringBuilder GerarRegE250(string dataVencimentoDoc, string periodoDoc)
        {
            StringBuilder stbRegistro = new StringBuilder();

            RegE250 lRegistro = new RegE250
            {
                COD_OR = "001",
                VL_OR = "0,00",
                DT_VCTO = dataVencimentoDoc,
                COD_REC = "100099",
                NUM_PROC = "0",
                IND_PROC = "0",
                PROC = "NAO INFORMADO",
                TXT_COMPL = "",
                MES_REF = periodoDoc
            };
            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.COD_OR.Trim() + "|");
            stbRegistro.Append(lRegistro.VL_OR.Trim() + "|");
            stbRegistro.Append(lRegistro.DT_VCTO.Trim() + "|");
            stbRegistro.Append(lRegistro.COD_REC.Trim() + "|");
            stbRegistro.Append(lRegistro.NUM_PROC.Trim() + "|");
            stbRegistro.Append(lRegistro.IND_PROC.Trim() + "|");
            stbRegistro.Append(lRegistro.PROC.Trim() + "|");
            stbRegistro.Append(lRegistro.TXT_COMPL.Trim() + "|");
            stbRegistro.Append(lRegistro.MES_REF.Trim() + "|");

            contadorBlocoE++;
            contadorRegE250++;

            return stbRegistro;
        }

        /// <summary>
        /// Counts itself first so that QTD_LIN_E includes this line. E001, E100, E110 and E116
        /// followed by E990 give 5.
        /// </summary>
        public StringBuilder GerarRegE990()
        {
            contadorBlocoE++;

            StringBuilder stbRegistro = new StringBuilder();

            RegE990 lRegistro = new RegE990
            {
                QTD_LIN_E = contadorBlocoE.ToString()
            };

            stbRegistro.Append("|" + lRegistro.REG.Trim() + "|");
            stbRegistro.Append(lRegistro.QTD_LIN_E.Trim() + "|");

            contadorRegE990++;

            return stbRegistro;
        }
    }
}
