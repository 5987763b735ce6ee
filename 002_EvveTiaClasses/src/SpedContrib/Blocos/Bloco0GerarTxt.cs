/*
 * Builds the lines of block 0 of a pipe-delimited tax file, one public method per record type,
 * each returning a StringBuilder shaped as |REG|field|...| with every field trimmed and no line
 * terminator added. Field values come from the domain object passed in (company, accountant,
 * supplier, product, CFOP, chart-of-accounts entry), from plain arguments or from fixed literals,
 * and GerarReg0110 also reads the static BlocoParametrizacao setting. Each method increments a
 * running block total and its own per-record counter, and callers read both through read-only
 * properties. GerarReg0990 writes the running total, so it belongs after every other block-0 line.
 * The counters only grow, so a reused instance carries its counts into the next file.
 */
using System;
using System.Linq;
using EvveTia.Classes.Config;
using System.Text;

using EvveTia.Classes.SpedContrib.Registros.Bloco0;
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class Bloco0GerarTxt
    {
        #region Propriedades

        /// <summary>
        /// Running count of every line this instance has produced, across all record types;
        /// GerarReg0990 adds one more for its own line before writing the value out.
        /// </summary>
        private long _contadorBloco0 = 0;

        public long ContadorBloco0
        {
            get { return _contadorBloco0; }
        }

        /// <summary>
        /// Per-record counters, one for each Gerar method below; each is incremented only by its
        /// own method, once per call, so it equals the number of lines of that record type produced
        /// so far.
        /// </summary>
        private long _contadorReg0000 = 0;

        public long ContadorReg0000
        {
            get { return _contadorReg0000; }
        }

        private long _contadorReg0001 = 0;

        public long ContadorReg0001
        {
            get { return _contadorReg0001; }
        }

        private long _contadorReg0100 = 0;

        public long ContadorReg0100
        {
            get { return _contadorReg0100; }
        }

        private long _contadorReg0110 = 0;

        public long ContadorReg0110
        {
            get { return _contadorReg0110; }
        }

        private long _contadorReg0111 = 0;

        public long ContadorReg0111
        {
            get { return _contadorReg0111; }
        }

        private long _contadorReg0140 = 0;

        public long ContadorReg0140
        {
            get { return _contadorReg0140; }
        }

        private long _contadorReg0145 = 0;

        public long ContadorReg0145
        {
            get { return _contadorReg0145; }
        }

        private long _contadorReg0150 = 0;

        public long ContadorReg0150
        {
            get { return _contadorReg0150; }
        }

        private long _contadorReg0190 = 0;

        public long ContadorReg0190
        {
            get { return _contadorReg0190; }
        }

        private long _contadorReg0200 = 0;

        public long ContadorReg0200
        {
            get { return _contadorReg0200; }
        }

        private long _contadorReg0400 = 0;

        public long ContadorReg0400
        {
            get { return _contadorReg0400; }
        }

        private long _contadorReg0500 = 0;

        public long ContadorReg0500
        {
            get { return _contadorReg0500; }
        }

        private long _contadorReg0990 = 0;

        public long ContadorReg0990
        {
            get { return _contadorReg0990; }
        }

        #endregion

        #region Métodos

        /// <summary>
        /// GerarReg 0000
        /// </summary>
        public StringBuilder GerarReg0000(EmpresaNf empresa, string dataInicial, string dataFinal, string versaoSped, string codFinSped, string numRecAnterior)
        {
            StringBuilder str = new StringBuilder();

            // Every string set here is trimmed below, so a null RazaoSocial, Cnpj or UF, or a null
            // argument, throws a NullReferenceException; IND_SIT_ESP and SUFRAMA are always empty
            // fields, and IND_NAT_PJ and IND_ATIV are fixed literals rather than company data.
            Reg0000 reg0000 = new Reg0000
            {
                COD_VER = versaoSped,
                TIPO_ESCRIT = codFinSped,
                IND_SIT_ESP = "",
                NUM_REC_ANTERIOR = numRecAnterior,
                DT_INI = dataInicial,
                DT_FIN = dataFinal,
                NOME = empresa.RazaoSocial,
                CNPJ = empresa.Cnpj,
                UF = empresa.UF,
                COD_MUN = empresa.CodCidade.ToString(),
                SUFRAMA = "",
                IND_NAT_PJ = "00",
                IND_ATIV = "2"
            };
            // REG comes from the Reg0000 instance, not from a parameter; this first Append writes
            // it between two pipes, and each later Append adds one field plus its closing pipe, so
            // the order of these calls is the column order of the line.
            str.Append(string.Format("|{0}|", reg0000.REG.Trim()));
            str.Append($"{reg0000.COD_VER.Trim()}|");
            str.Append($"{reg0000.TIPO_ESCRIT.Trim()}|");
            str.Append($"{reg0000.IND_SIT_ESP.Trim()}|");
            str.Append($"{reg0000.NUM_REC_ANTERIOR.Trim()}|");
            str.Append($"{reg0000.DT_INI.Trim()}|");
            str.Append($"{reg0000.DT_FIN.Trim()}|");
            str.Append($"{reg0000.NOME.Trim()}|");
            str.Append($"{reg0000.CNPJ.Trim()}|");
            str.Append($"{reg0000.UF.Trim()}|");
            str.Append($"{reg0000.COD_MUN.Trim()}|");
            str.Append($"{reg0000.SUFRAMA.Trim()}|");
            str.Append($"{reg0000.IND_NAT_PJ.Trim()}|");
            str.Append($"{reg0000.IND_ATIV.Trim()}|");
            // The counters move only after the text is built, so a call that throws midway leaves
            // both counts unchanged.
            _contadorBloco0++;
            _contadorReg0000++;

            return str;
        }

        /// <summary>
        /// GerarReg 0001
        /// </summary>
        public StringBuilder GerarReg0001()
        {
            StringBuilder str = new StringBuilder();
            // IND_MOV is always the literal "0", whatever data the other block-0 records hold.
            Reg0001 reg0001 = new Reg0001
            {
                IND_MOV = "0"
            };

            str.Append(string.Format("|{0}|", reg0001.REG.Trim()));
            str.Append($"{reg0001.IND_MOV.Trim()}|");
            _contadorBloco0++;
            _contadorReg0001++;

            return str;
        }

        /// <summary>
        /// GerarReg 0100
        /// </summary>
        public StringBuilder GerarReg0100(ContabilContador contador)
        {
            StringBuilder str = new StringBuilder();

            // COMPL is always empty and COD_MUN is the numeric city code turned into text; the
            // Append calls below, not this initializer, set the column order.
            Reg0100 reg0100 = new Reg0100
            {
                BAIRRO = contador.Bairro,
                CEP = contador.CEP,
                CNPJ = contador.CNPJ,
                COD_MUN = contador.CodCidade.ToString(),
                COMPL = "",
                CPF = contador.CPF,
                CRC = contador.CRC,
                EMAIL = contador.Email,
                END = contador.Endereco,
                FAX = contador.Fax,
                FONE = contador.Telefone,
                NOME = contador.NomeContador,
                NUM = contador.NumeroCasa
            };
            str.Append(string.Format("|{0}|", reg0100.REG.Trim()));
            str.Append($"{reg0100.NOME.Trim()}|");
            str.Append($"{reg0100.CPF.Trim()}|");
            str.Append($"{reg0100.CRC.Trim()}|");
            str.Append($"{reg0100.CNPJ.Trim()}|");
            str.Append($"{reg0100.CEP.Trim()}|");
            str.Append($"{reg0100.END.Trim()}|");
            str.Append($"{reg0100.NUM.Trim()}|");
            str.Append($"{reg0100.COMPL.Trim()}|");
            str.Append($"{reg0100.BAIRRO.Trim()}|");
            str.Append($"{reg0100.FONE.Trim()}|");
            str.Append($"{reg0100.FAX.Trim()}|");
            str.Append($"{reg0100.EMAIL.Trim()}|");
            str.Append($"{reg0100.COD_MUN.Trim()}|");
            _contadorBloco0++;
            _contadorReg0100++;

            return str;
        }

        public StringBuilder GerarReg0110()
        {
            StringBuilder str = new StringBuilder();
            Reg0110 reg0110 = new Reg0110();

            // The field values depend on static, process-wide state rather than on an argument;
            // for any value other than LucroReal or LucroPresumido the four fields stay as the new
            // Reg0110 holds them and are still trimmed below.
            if (BlocoParametrizacao.TipoEmpresaSpedContrib == TipoEmpresaSpedContrib.LucroReal)
            {
                reg0110.COD_INC_TRIB = "1";
                reg0110.IND_APRO_CRED = "2";
                reg0110.COD_TIPO_CONT = "1";
                // Under LucroReal, IND_REG_CUM is written as an empty field; under LucroPresumido
                // it gets a fixed value.
                reg0110.IND_REG_CUM = "";
            }
            else if (BlocoParametrizacao.TipoEmpresaSpedContrib == TipoEmpresaSpedContrib.LucroPresumido)
            {
                reg0110.COD_INC_TRIB = "2";
                reg0110.IND_APRO_CRED = "1";
                reg0110.COD_TIPO_CONT = "1";
                reg0110.IND_REG_CUM = "9";
            }

            str.Append(string.Format("|{0}|", reg0110.REG.Trim()));
            str.Append($"{reg0110.COD_INC_TRIB.Trim()}|");
            str.Append($"{reg0110.IND_APRO_CRED.Trim()}|");
            str.Append($"{reg0110.COD_TIPO_CONT.Trim()}|");
            str.Append($"{reg0110.IND_REG_CUM.Trim()}|");
            _contadorBloco0++;
            _contadorReg0110++;

            return str;
        }

        public StringBuilder GerarReg0111(decimal totalReceitaBruta)
        {
            StringBuilder str = new StringBuilder();

            Reg0111 reg0111 = new Reg0111
            {
                REC_BRU_NCUM_TRIB_MI = totalReceitaBruta.ToString("0.00"),
                REC_BRU_NCUM_NT_MI = "0,00",
                REC_BRU_NCUM_EXP = "0,00",
                REC_BRU_CUM = "0,00",
                REC_BRU_TOTAL = totalReceitaBruta.ToString("0.00")
            };

            str.Append(string.Format("|{0}|", reg0111.REG.Trim()));
            str.Append($"{reg0111.REC_BRU_NCUM_TRIB_MI.Trim()}|");
            str.Append($"{reg0111.REC_BRU_NCUM_NT_MI.Trim()}|");
            str.Append($"{reg0111.REC_BRU_NCUM_EXP.Trim()}|");
            str.Append($"{reg0111.REC_BRU_CUM.Trim()}|");
            str.Append($"{reg0111.REC_BRU_TOTAL.Trim()}|");
            _contadorBloco0++;
            _contadorReg0111++;

            return str;
        }

        /// <summary>
        /// GerarReg 0140
        /// </summary>
        public StringBuilder GerarReg0140(EmpresaNf empresa)
        {
            StringBuilder str = new StringBuilder();
            Reg0140 reg0140 = new Reg0140
            {
                COD_EST = empresa.CodEmpresa.ToString(),
                NOME = empresa.RazaoSocial,
                CNPJ = empresa.Cnpj,
                UF = empresa.UF,
                IE = empresa.InscEst,
                COD_MUN = empresa.CodCidade.ToString(),
                IM = empresa.InscMun,
                SUFRAMA = ""
            };

            str.Append(string.Format("|{0}|", reg0140.REG.Trim()));
            str.Append($"{reg0140.COD_EST.Trim()}|");
            str.Append($"{reg0140.NOME.Trim()}|");
            str.Append($"{reg0140.CNPJ.Trim()}|");
            str.Append($"{reg0140.UF.Trim()}|");
            str.Append($"{reg0140.IE.Trim()}|");
            str.Append($"{reg0140.COD_MUN.Trim()}|");
            str.Append($"{reg0140.IM.Trim()}|");
            str.Append($"{reg0140.SUFRAMA.Trim()}|");
            _contadorBloco0++;
            _contadorReg0140++;

            return str;
        }

        /// <summary>
        /// GerarReg 0145
        /// </summary>
        public StringBuilder GerarReg0145(decimal totalReceitaBruta)
        {
            StringBuilder str = new StringBuilder();
            Reg0145 reg0145 = new Reg0145
            {
                COD_INC_TRIB = "1",
                VL_REC_TOT = totalReceitaBruta.ToString("0.00"),
                VL_REC_ATIV = totalReceitaBruta.ToString("0.00"),
                VL_REC_DEMAIS_ATIV = "0,00",
                INFO_COMPL = ""
            };

            str.Append(string.Format("|{0}|", reg0145.REG.Trim()));
            str.Append($"{reg0145.COD_INC_TRIB.Trim()}|");
            str.Append($"{reg0145.VL_REC_TOT.Trim()}|");
            str.Append($"{reg0145.VL_REC_ATIV.Trim()}|");
            str.Append($"{reg0145.VL_REC_DEMAIS_ATIV.Trim()}|");
            str.Append($"{reg0145.INFO_COMPL.Trim()}|");
            _contadorBloco0++;
            _contadorReg0145++;

            return str;
        }

        /// <summary>
        /// GerarReg 0150
        /// </summary>
        public StringBuilder GerarReg0150(Pessoa fornecedor)
        {
            StringBuilder str = new StringBuilder();
            Reg0150 reg0150 = new Reg0150();

            // Name, address, number and district go through LimparTexto(false) before they are
            // written; COD_PART reuses the same Cpf document as the participant code.
            reg0150.BAIRRO = fornecedor.Bairro.LimparTexto(false);
            reg0150.COD_MUN = fornecedor.CodCidade.ToString();
            reg0150.COD_PAIS = fornecedor.CodPais.ToString();
            reg0150.COD_PART = fornecedor.Cpf;
            reg0150.COMPL = "";

            // A document of exactly 11 characters fills the CPF column; any other length, 14 or
            // otherwise, fills CNPJ, and the other column is left empty. A null Cpf throws here.
            if (fornecedor.Cpf.Length == 11)
            {
                reg0150.CPF = fornecedor.Cpf;
                reg0150.CNPJ = "";
            }
            else
            {
                reg0150.CPF = "";
                reg0150.CNPJ = fornecedor.Cpf;
            }

            reg0150.END = fornecedor.Endereco.LimparTexto(false);
            // An IE of exactly "0" becomes an empty field; any other value goes through
            // ValuesNumeric.
            reg0150.IE = fornecedor.IE == "0" ? "" : fornecedor.IE.ValuesNumeric();
            reg0150.NOME = fornecedor.Nome.LimparTexto(false);
            reg0150.NUM = fornecedor.NumCasa.LimparTexto(false);
            reg0150.SUFRAMA = "";

            // The output order (code, name, country, CNPJ, CPF, IE, city, SUFRAMA, address,
            // number, complement, district) differs from the assignment order above.
            str.Append("|" + reg0150.REG.Trim() + "|");
            str.Append($"{reg0150.COD_PART.Trim()}|");
            str.Append($"{reg0150.NOME.Trim()}|");
            str.Append($"{reg0150.COD_PAIS.Trim()}|");
            str.Append($"{reg0150.CNPJ.Trim()}|");
            str.Append($"{reg0150.CPF.Trim()}|");
            str.Append($"{reg0150.IE.Trim()}|");
            str.Append($"{reg0150.COD_MUN.Trim()}|");
            str.Append($"{reg0150.SUFRAMA.Trim()}|");
            str.Append($"{reg0150.END.Trim()}|");
            str.Append($"{reg0150.NUM.Trim()}|");
            str.Append($"{reg0150.COMPL.Trim()}|");
            str.Append($"{reg0150.BAIRRO.Trim()}|");

            _contadorBloco0++;
            _contadorReg0150++;

            return str;
        }

        public StringBuilder GerarReg0190(string strUnidadeMedida)
        {
            StringBuilder str = new StringBuilder();

            Reg0190 reg0190 = new Reg0190
            {
                UNID = strUnidadeMedida,
                DESCR = $"Descricao {strUnidadeMedida}"
            };

            str.Append("|" + reg0190.REG.Trim() + "|");
            str.Append($"{reg0190.UNID.Trim()}|");
            str.Append($"{reg0190.DESCR.Trim()}|");
            _contadorBloco0++;
            _contadorReg0190++;

            return str;
        }

        /// <summary>
        /// GerarReg 0200
        /// </summary>
        public StringBuilder GerarReg0200(Produtos.ProdutoGeral2 produto)
        {
            StringBuilder str = new StringBuilder();
            Reg0200 reg0200 = new Reg0200()
            {
                COD_ITEM = produto.CodProduto.ToString(),
                DESCR_ITEM = produto.DescricaoProduto.Replace('|',' '),
                COD_BARRA = produto.CodBarra,
                COD_ANT_ITEM = "",
                UNID_INV = produto.EmbVendaTipo,
                TIPO_ITEM = "00",
                COD_NCM = produto.CodNCM.Length == 8 ? produto.CodNCM : "",
                EX_IPI = "",
                COD_GEN = "00",
                COD_LST = "",
                ALIQ_ICMS = produto.AliquotaIcms.ToString("0.00")
            };

            str.Append(string.Format("|{0}|", reg0200.REG.Trim()));
            str.Append($"{reg0200.COD_ITEM.Trim()}|");
            str.Append($"{reg0200.DESCR_ITEM.Trim()}|");
            str.Append($"{reg0200.COD_BARRA.Trim()}|");
            str.Append($"{reg0200.COD_ANT_ITEM.Trim()}|");
            str.Append($"{reg0200.UNID_INV.Trim()}|");
            str.Append($"{reg0200.TIPO_ITEM.Trim()}|");
            str.Append($"{reg0200.COD_NCM.Trim()}|");
            str.Append($"{reg0200.EX_IPI.Trim()}|");
            str.Append($"{reg0200.COD_GEN.Trim()}|");
            str.Append($"{reg0200.COD_LST.Trim()}|");
            str.Append($"{reg0200.ALIQ_ICMS.Trim()}|");
            _contadorBloco0++;
            _contadorReg0200++;

            return str;
        }

        /// <summary>
        /// GerarReg 0400
        /// </summary>
        public StringBuilder GerarReg0400(CFOPCad cfop)
        {
            StringBuilder str = new StringBuilder();
            Reg0400 reg0400 = new Reg0400()
            { COD_NAT = cfop.CFOP, DESCR_NAT = cfop.DescricaoCFOP.ToUpper() };

            str.Append(string.Format("|{0}|", reg0400.REG.Trim()));
            str.Append($"{reg0400.COD_NAT.Trim()}|");
            str.Append($"{reg0400.DESCR_NAT.Trim()}|");
            _contadorBloco0++;
            _contadorReg0400++;

            return str;
        }

        /// <summary>
        /// GerarReg 0500
        /// </summary>
        public StringBuilder GerarReg0500(SpedPlanoContasContabeis planoContaContabil, string dataInclusao)
        {
            StringBuilder str = new StringBuilder();
            Reg0500 reg0500 = new Reg0500
            {
                DT_ALT = dataInclusao,
                COD_NAT_CC = planoContaContabil.CodigoNaturezaConta,
                IND_CTA = planoContaContabil.IndicadorTipoConta,
                NIVEL = planoContaContabil.NivelConta,
                COD_CTA = planoContaContabil.CodigoConta,
                NOME_CTA = planoContaContabil.NomeConta.ToUpper().LimparTexto(false),
                COD_CTA_REF = planoContaContabil.CodigoContaCorrelRFB,
                CNPJ_EST = "",
            };
            str.Append(string.Format("|{0}|", reg0500.REG.Trim()));
            str.Append($"{reg0500.DT_ALT.Trim()}|");
            str.Append($"{reg0500.COD_NAT_CC.Trim()}|");
            str.Append($"{reg0500.IND_CTA.Trim()}|");
            str.Append($"{reg0500.NIVEL.Trim()}|");
            str.Append($"{reg0500.COD_CTA.Trim()}|");
            str.Append($"{reg0500.NOME_CTA.Trim()}|");
            str.Append($"{reg0500.COD_CTA_REF.Trim()}|");
            str.Append($"{reg0500.CNPJ_EST.Trim()}|");

            _contadorBloco0++;
            _contadorReg0500++;

            return str;
        }

        /// <summary>
        /// GerarReg 0990
        /// </summary>
        public StringBuilder GerarReg0990()
        {
            // The counter goes up before it is read, so the line count includes this closing line;
            // after 0000, 0001 and 0100 it is 4.
            _contadorBloco0++;
            StringBuilder str = new StringBuilder();
            Reg0990 reg0990 = new Reg0990
            {
                QTD_LIN_0 = _contadorBloco0.ToString()
            };

            str.Append(string.Format("|{0}|", reg0990.REG.Trim()));
            str.Append($"{reg0990.QTD_LIN_0.Trim()}|");
            _contadorReg0990++;

            return str;
        }

        #endregion
    }
}
