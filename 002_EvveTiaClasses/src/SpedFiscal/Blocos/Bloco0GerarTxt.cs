/*
 * Formats block 0 registers of the SPED fiscal text file as pipe-delimited lines of the form
 * |REG|field|...|field|. Each method fills a register object, appends its trimmed fields in layout
 * order, and returns a new StringBuilder with no line terminator. Every method raises two
 * counters: one for its own register type and contadorBloco0 for the whole block. GerarReg0990
 * writes contadorBloco0 as the block's line count, so it has to come after every other register of
 * the block. The counters never reset, so a second block built by the same instance would continue
 * the earlier counts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.SpedFiscal.Registros.Bloco0;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class Bloco0GerarTxt
    {
        /// <summary>
        /// These are running line counts: contadorBloco0 totals all of block 0, and each other
        /// field counts a single register type.
        /// </summary>
        long contadorBloco0 = 0, contadorReg0000 = 0, contadorReg0001 = 0, contadorReg0005 = 0, contadorReg0100 = 0, contadorReg0150 = 0, contadorReg0190 = 0;
        long contadorReg0200 = 0, contadorReg0400 = 0, contadorReg0450 = 0, contadorReg0460 = 0, contadorReg0990 = 0;

        /// <summary>
        /// These getters give read-only access; only the Gerar methods change the counters.
        /// </summary>
        public long ContadorBloco0 { get => contadorBloco0; }
        public long ContadorReg0000 { get => contadorReg0000; }
        public long ContadorReg0001 { get => contadorReg0001; }
        public long ContadorReg0005 { get => contadorReg0005; }
        public long ContadorReg0100 { get => contadorReg0100; }
        public long ContadorReg0150 { get => contadorReg0150; }
        public long ContadorReg0190 { get => contadorReg0190; }
        public long ContadorReg0200 { get => contadorReg0200; }
        public long ContadorReg0400 { get => contadorReg0400; }
        public long ContadorReg0450 { get => contadorReg0450; }
        public long ContadorReg0460 { get => contadorReg0460; }
        public long ContadorReg0990 { get => contadorReg0990; }

        /// <summary>
        /// Builds register 0000. Any codFinSped other than "0" or "1" becomes "0", so "2" turns
        /// into "0". IND_PERFIL is "A" for Normal taxation and "B" for any other value. CPF and
        /// SUFRAMA are always empty, and IND_ATIV is fixed at "1".
        /// </summary>
        public StringBuilder GerarReg0000(EmpresaNf empresa, string dataInicial, string dataFinal, string codFinSped, string leiaute, TipoTributacaoEmpresa tipoTributacaoEmpresa)
        {
            List<string> lstCodFinSped = new List<string>() { "0", "1" };
            if (!lstCodFinSped.Contains(codFinSped)) codFinSped = "0";

            StringBuilder strReg0000 = new StringBuilder();

            Reg0000 reg0000 = new Reg0000()
            {
                CNPJ = empresa.Cnpj,
                COD_FIN = codFinSped,
                COD_MUN = empresa.CodCidade.ToString(),
                COD_VER = leiaute,
                CPF = "",
                DT_INI = dataInicial,
                DT_FIN = dataFinal,
                IE = empresa.InscEst,
                IM = empresa.InscMun,
                IND_ATIV = "1",
                IND_PERFIL = tipoTributacaoEmpresa == TipoTributacaoEmpresa.Normal ? "A" : "B",
                NOME = empresa.RazaoSocial,
                SUFRAMA = "",
                UF = empresa.UF
            };

            // Each field is trimmed and followed by a pipe, so every company field used here must
            // be non-null or Trim throws. The order of these appends, not the initializer order,
            // defines the field layout.
            strReg0000.Append('|' + reg0000.REG.Trim() + '|' );
            strReg0000.Append(reg0000.COD_VER.Trim() + '|');
            strReg0000.Append(reg0000.COD_FIN.Trim() + '|');
            strReg0000.Append(reg0000.DT_INI.Trim() + '|');
            strReg0000.Append(reg0000.DT_FIN.Trim() + '|');
            strReg0000.Append(reg0000.NOME.Trim() + '|');
            strReg0000.Append(reg0000.CNPJ.Trim() + '|');
            strReg0000.Append(reg0000.CPF.Trim() + '|');
            strReg0000.Append(reg0000.UF.Trim() + '|');
            strReg0000.Append(reg0000.IE.Trim() + '|');
            strReg0000.Append(reg0000.COD_MUN.Trim() + '|');
            strReg0000.Append(reg0000.IM.Trim() + '|');
            strReg0000.Append(reg0000.SUFRAMA.Trim() + '|');
            strReg0000.Append(reg0000.IND_PERFIL.Trim() + '|');
            strReg0000.Append(reg0000.IND_ATIV.Trim() + '|');

            // Both counters rise together, so the line count written later by GerarReg0990
            // includes this line.
            contadorBloco0++; contadorReg0000++;

            return strReg0000;
        }

        /// <summary>
        /// Builds register 0001 with IND_MOV fixed at "0", regardless of what the rest of the block
        /// contains.
        /// </summary>
        public StringBuilder GerarReg0001()
        {
            StringBuilder strReg0001 = new StringBuilder();

            Reg0001 reg0001 = new Reg0001() { IND_MOV = "0" };

            strReg0001.Append('|' + reg0001.REG.Trim() + '|');
            strReg0001.Append(reg0001.IND_MOV.Trim() + '|');

            contadorBloco0++; contadorReg0001++;

            return strReg0001;
        }

        /// <summary>
        /// Builds register 0005 from the company. FANTASIA takes the RazaoSocial, COMPL and EMAIL
        /// are empty, and the same ValuesNumeric result of Telefone fills both FONE and FAX.
        /// </summary>
        public StringBuilder GerarReg0005(EmpresaNf empresa)
        {
            StringBuilder strReg0005 = new StringBuilder();

            Reg0005 reg0005 = new Reg0005()
            {
                BAIRRO = empresa.Bairro,
                CEP = empresa.CEP,
                COMPL = "",
                EMAIL = string.Empty,
                END = empresa.Endereco,
                FANTASIA = empresa.RazaoSocial,
                FAX = empresa.Telefone.ValuesNumeric(),
                FONE = empresa.Telefone.ValuesNumeric(),
                NUM = empresa.NumCasa.ValuesNumeric()
            };

            strReg0005.Append('|' + reg0005.REG.Trim() + '|');
            strReg0005.Append(reg0005.FANTASIA.Trim() + '|');
            strReg0005.Append(reg0005.CEP.Trim() + '|');
            strReg0005.Append(reg0005.END.Trim() + '|');
            strReg0005.Append(reg0005.NUM.Trim() + '|');
            strReg0005.Append(reg0005.COMPL.Trim() + '|');
            strReg0005.Append(reg0005.BAIRRO.Trim() + '|');
            strReg0005.Append(reg0005.FONE.Trim() + '|');
            strReg0005.Append(reg0005.FAX.Trim() + '|');
            strReg0005.Append(reg0005.EMAIL.Trim() + '|');

            contadorBloco0++; contadorReg0005++;

            return strReg0005;
        }

        /// <summary>
        /// Builds register 0100 from the accountant. contador must be non-null, so a null returned
        /// by SpedReg0100 has to be handled before this call. CEP, phone, fax and house number pass
        /// through ValuesNumeric, while the other fields are used as stored.
        /// </summary>
        public StringBuilder GerarReg0100(ContabilContador contador)
        {
            StringBuilder strReg0100 = new StringBuilder();

            Reg0100 reg0100 = new Reg0100()
            {
                BAIRRO = contador.Bairro,
                CEP = contador.CEP.ValuesNumeric(),
                CNPJ = contador.CNPJ,
                COD_MUN = contador.CodCidade.ToString(),
                COMPL = "",
                CPF = contador.CPF,
                CRC = contador.CRC,
                EMAIL = contador.Email,
                END = contador.Endereco,
                FAX = contador.Fax.ValuesNumeric(),
                FONE = contador.Telefone.ValuesNumeric(),
                NOME = contador.NomeContador,
                NUM = contador.NumeroCasa.ValuesNumeric()
            };

            strReg0100.Append('|' + reg0100.REG.Trim() + '|');
            strReg0100.Append(reg0100.NOME.Trim() + '|');
            strReg0100.Append(reg0100.CPF.Trim() + '|');
            strReg0100.Append(reg0100.CRC.Trim() + '|');
            strReg0100.Append(reg0100.CNPJ.Trim() + '|');
            strReg0100.Append(reg0100.CEP.Trim() + '|');
            strReg0100.Append(reg0100.END.Trim() + '|');
            strReg0100.Append(reg0100.NUM.Trim() + '|');
            strReg0100.Append(reg0100.COMPL.Trim() + '|');
            strReg0100.Append(reg0100.BAIRRO.Trim() + '|');
            strReg0100.Append(reg0100.FONE.Trim() + '|');
            strReg0100.Append(reg0100.FAX.Trim() + '|');
            strReg0100.Append(reg0100.EMAIL.Trim() + '|');
            strReg0100.Append(reg0100.COD_MUN.Trim() + '|');

            contadorBloco0++; contadorReg0100++;

            return strReg0100;
        }

        /// <summary>
        /// Builds register 0150 for one participant; Pessoa.Cpf holds either kind of document
        /// number and also serves as COD_PART.
        /// </summary>
        public StringBuilder GerarReg0150(Pessoa fornecedor)
        {
            StringBuilder strReg0150 = new StringBuilder();

            Reg0150 reg0150 = new Reg0150()
            {
                BAIRRO = fornecedor.Bairro.RemoverAcentos(),
                COD_MUN = fornecedor.CodCidade.ToString(),
                COD_PAIS = fornecedor.CodPais.ToString(),
                COD_PART = fornecedor.Cpf,
                COMPL = "",
            };
            // An 11-character value goes to CPF and anything else goes to CNPJ. A 14-digit number
            // therefore fills CNPJ and leaves CPF empty, and so does a value of any other length.
            if(fornecedor.Cpf.Length == 11) {
                reg0150.CPF = fornecedor.Cpf;
                reg0150.CNPJ = "";
            }
            else
            {
                reg0150.CPF = "";
                reg0150.CNPJ = fornecedor.Cpf;
            }
            reg0150.END = fornecedor.Endereco.RemoverAcentos();
            // An IE stored as "0" is written as empty, while any other IE passes through
            // ValuesNumeric.
            reg0150.IE = fornecedor.IE == "0" ? "" : fornecedor.IE.ValuesNumeric();
            reg0150.NOME = fornecedor.Nome.RemoverAcentos();
            // Accents are removed from name, address, district and number before output, and the
            // number then also passes through ValuesNumeric.
            reg0150.NUM = fornecedor.NumCasa.RemoverAcentos().ValuesNumeric();
            reg0150.SUFRAMA = "";

            strReg0150.Append('|' + reg0150.REG.Trim() + '|');
            strReg0150.Append(reg0150.COD_PART.Trim() + '|');
            strReg0150.Append(reg0150.NOME.Trim() + '|');
            strReg0150.Append(reg0150.COD_PAIS.Trim() + '|');
            strReg0150.Append(reg0150.CNPJ.Trim() + '|');
            strReg0150.Append(reg0150.CPF.Trim() + '|');
            strReg0150.Append(reg0150.IE.Trim() + '|');
            strReg0150.Append(reg0150.COD_MUN.Trim() + '|');
            strReg0150.Append(reg0150.SUFRAMA.Trim() + '|');
            strReg0150.Append(reg0150.END.Trim() + '|');
            strReg0150.Append(reg0150.NUM.Trim() + '|');
            strReg0150.Append(reg0150.COMPL.Trim() + '|');
            strReg0150.Append(reg0150.BAIRRO.Trim() + '|');

            contadorBloco0++; contadorReg0150++;

            return strReg0150;
        }

        /// <summary>
        /// Builds register 0190 for one unit, with a description made of the unit prefixed by
        /// "Descricao ", so "UN" gives DESCR "Descricao UN".
        /// </summary>
        public StringBuilder GerarReg0190(string strUnidadeMedida)
        {
            StringBuilder strReg0190 = new StringBuilder();

            Reg0190 reg0190 = new Reg0190() { UNID = strUnidadeMedida, DESCR = "Descricao " + strUnidadeMedida };

            strReg0190.Append('|' + reg0190.REG.Trim() + '|');
            strReg0190.Append(reg0190.UNID.Trim() + '|');
            strReg0190.Append(reg0190.DESCR.Trim() + '|');

            contadorBloco0++; contadorReg0190++;

            return strReg0190;
        }

        /// <summary>
        /// Builds register 0200 for one product. TIPO_ITEM and COD_GEN are fixed at "00", and
        /// COD_ANT_ITEM, EX_IPI, COD_LST and CEST are empty. Pipes in the description become spaces
        /// so they cannot split the line.
        /// </summary>
        public StringBuilder GerarReg0200(Produtos.ProdutoGeral2 produto)
        {
            StringBuilder strReg0200 = new StringBuilder();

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
                ALIQ_ICMS = produto.AliquotaIcms.ToString("0.00"),
                CEST = "" 
            };

            // COD_NCM holds the NCM only when it is exactly eight characters long, otherwise it is
            // empty. ALIQ_ICMS is formatted with two decimals in the current culture, so 18 gives
            // "18.00", or "18,00" under a comma culture.
            strReg0200.Append('|' + reg0200.REG.Trim() + '|');
            strReg0200.Append(reg0200.COD_ITEM.Trim() + '|');
            strReg0200.Append(reg0200.DESCR_ITEM.Trim() + '|');
            strReg0200.Append(reg0200.COD_BARRA.Trim() + '|');
            strReg0200.Append(reg0200.COD_ANT_ITEM.Trim() + '|');
            strReg0200.Append(reg0200.UNID_INV.Trim() + '|');
            strReg0200.Append(reg0200.TIPO_ITEM.Trim() + '|');
            strReg0200.Append(reg0200.COD_NCM.Trim() + '|');
            strReg0200.Append(reg0200.EX_IPI.Trim() + '|');
            strReg0200.Append(reg0200.COD_GEN.Trim() + '|');
            strReg0200.Append(reg0200.COD_LST.Trim() + '|');
            strReg0200.Append(reg0200.ALIQ_ICMS.Trim() + '|');
            strReg0200.Append(reg0200.CEST.Trim() + '|');

            contadorBloco0++; contadorReg0200++;

            return strReg0200;
        }

        /// <summary>
        /// Builds register 0400 from a CFOP row, using the CFOP code as COD_NAT and the upper-cased
        /// description as DESCR_NAT.
        /// </summary>
        public StringBuilder GerarReg0400(CFOPCad cfop)
        {
            StringBuilder strReg0400 = new StringBuilder();

            Reg0400 reg0400 = new Reg0400()
            {
                COD_NAT = cfop.CFOP,
                DESCR_NAT = cfop.DescricaoCFOP.ToUpper()
            };

            strReg0400.Append('|' + reg0400.REG.Trim() + '|');
            strReg0400.Append(reg0400.COD_NAT.Trim() + '|');
            strReg0400.Append(reg0400.DESCR_NAT.Trim() + '|');

            contadorBloco0++; contadorReg0400++;

            return strReg0400;
        }

        /// <summary>
        /// Builds register 0450 from the given code and upper-cased text; textoInfo must be
        /// non-null because ToUpper is called on it.
        /// </summary>
        public StringBuilder GerarReg0450(string codigoInfo, string textoInfo)
        {
            StringBuilder strReg0450 = new StringBuilder();

            Reg0450 reg0450 = new Reg0450()
            {
                COD_INF = codigoInfo,
                TXT = textoInfo.ToUpper()
            };

            strReg0450.Append('|' + reg0450.REG.Trim() + '|');
            strReg0450.Append(reg0450.COD_INF.Trim() + '|');
            strReg0450.Append(reg0450.TXT.Trim() + '|');

            contadorBloco0++; contadorReg0450++;

            return strReg0450;
        }

        /// <summary>
        /// Builds register 0460 the same way as 0450, keyed by codigoObs, with the text
        /// upper-cased.
        /// </summary>
        public StringBuilder GerarReg0460(string codigoObs, string textoInfo)
        {
            StringBuilder strReg0460 = new StringBuilder();

            Reg0460 reg0460 = new Reg0460()
            {
                COD_OBS = codigoObs,
                TXT = textoInfo.ToUpper()
            };

            strReg0460.Append('|' + reg0460.REG.Trim() + '|');
            strReg0460.Append(reg0460.COD_OBS.Trim() + '|');
            strReg0460.Append(reg0460.TXT.Trim() + '|');

            contadorBloco0++; contadorReg0460++;

            return strReg0460;
        }

        /// <summary>
        /// Closes block 0 with its line count. contadorBloco0 is raised before it is read, so the
        /// count includes this 0990 line; after 0000, 0001, 0005 and 0100 it writes 5. A second
        /// call would raise the block counter again.
        /// </summary>
        public StringBuilder GerarReg0990()
        {
            contadorBloco0++;
            StringBuilder strReg0990 = new StringBuilder();

            Reg0990 reg0990 = new Reg0990() { QTD_LIN_0 = contadorBloco0.ToString() };

            strReg0990.Append('|' + reg0990.REG.Trim() + '|');
            strReg0990.Append(reg0990.QTD_LIN_0.Trim() + '|');

            // Only the register counter rises here, because the block counter was already raised
            // at the top of the method.
            contadorReg0990++;

            return strReg0990;
        }
    }
}
