/*
 * Plain data shapes for the tax rules response. Retorno holds a header and a list of grupo. Each
 * grupo carries NCM and CEST codes, one piscofins block, one ipi block, a list of regra entries
 * keyed by uf, and a list of product strings. No behaviour is defined here, and every field is set
 * from outside.
 */
using System;
using System.Collections.Generic;

namespace EvveTia.Classes.iMendes.Retorno
{
    /// <summary>
    /// Shares its name with the request header in the Envio namespace; a file's using directives
    /// decide which one it sees.
    /// </summary>
    public class cabecalho
    {
        public string cnpj { get; set; }
        public DateTime dthr { get; set; }
        public int prodEnv { get; set; }
        public int prodRet { get; set; }
        public int transacao { get; set; }
        public string mensagem { get; set; }

    }

    public class grupo
    {
        public int codigo { get; set; }
        public string ncm { get; set; }
        public string cest { get; set; }
        public string lista { get; set; }
        public string tipo { get; set; }
        public piscofins piscofins { get; set; }
        public ipi ipi { get; set; }
        public List<regra> regra { get; set; }
        public List<string> produto { get; set; }
    }

    public class ipi
    {
        public string cstEnt { get; set; }
        public string cstSai { get; set; }
        public string aliqipi { get; set; }
        public string codenq { get; set; }
        public string ex { get; set; }
    }

    public class piscofins
    {
        public string cstEnt { get; set; }
        public string cstSai { get; set; }
        public string aliqPis { get; set; }
        public string aliqCofins { get; set; }
        public string nri { get; set; }
    }

    /// <summary>
    /// Every rate and code is kept as a string, so callers must parse numbers themselves.
    /// </summary>
    public class regra
    {
        public string uf { get; set; }
        public string pICMSPDV { get; set; }
        public string simbPDV { get; set; }
        public string cst { get; set; }
        public string csosn { get; set; }
        public string aliqicms { get; set; }
        public string reducaobcicms { get; set; }
        public string reducaobcicmsst { get; set; }
        public string aliqicmsst { get; set; }
        public string iva { get; set; }
        public string fcp { get; set; }
        public string codBenef { get; set; }
        public string pDifer { get; set; }
        public string antecipado { get; set; }
        public string icmsdeson { get; set; }
        public string cfopCompra { get; set; }
        public string cfopVenda { get; set; }
        public string desonerado { get; set; }
        public string excecao { get; set; }
    }

    /// <summary>
    /// Top-level object of the response.
    /// </summary>
    public class Retorno
    {
        public cabecalho cabecalho { get; set; }
        public List<grupo> grupo { get; set; }
    }

}
