/*
 * Assembles the request for the tax rules query: a header built from the company, a list of
 * states, and a list of products that the caller appends. The constructor validates first, then
 * creates the lists and the header. The uf list must exist before CrieCabecalho runs, because it
 * adds the company's state to it. ObtenhaListaDeProdutosParaEnviar returns the live list, not a
 * copy.
 */
using EvveTia.Classes.Geral;
using EvveTia.Classes.Produtos;
using EvveTia.Classes.Usuario;
using DalviZa.Util;
using System;
using System.Collections.Generic;

namespace EvveTia.Classes.iMendes.Envio
{
    public class cabecalho
    {
        public string cnpj { get; set; }

        public string cnae { get; set; }

        public EnumCodigoRegimeTributario crt { get; set; }

        public string regimeEspecial { get; set; }

        public string codFaixa { get; set; }

        public string regimeTrib { get; set; }

        public EnumTipoDeAmbiente amb { get; set; }
    }

    public class Envio : IServicoImendes
    {
        public cabecalho cabecalho { get; set; }
        public List<string> uf {get;set;}
        
        public List<produto> produto { get; private set; }

        public EnumTipoDeServicoIMendes enumTipoDeServicoImendes { get; set; }
        public EnumTipoDeConsultaIMendes enumTipoDeConsultaImendes { get; set; }

        /// <summary>
        /// A validation failure propagates out of the constructor, so no instance is produced.
        /// </summary>
        public Envio(EmpresaNf empresaAtual)
        {
            try
            {
                //Valide dados antes de solicitar a consulta
                ValidadorDeDadosImendes.ValideDadosParaConsultarImendes();

                produto = new List<produto>();

                uf = new List<string>();
                cabecalho = CrieCabecalho(empresaAtual);
                enumTipoDeServicoImendes = EnumTipoDeServicoIMendes.ConsultaTributaria;
                enumTipoDeConsultaImendes = EnumTipoDeConsultaIMendes.ConsultaRegrasFiscais;

            }
            catch (Exception e)
            {
                throw e;
            }

        }

        private cabecalho CrieCabecalho(EmpresaNf empresa)
        {
            cabecalho i_cabecalho = new cabecalho();

            // Only a setting of exactly "1" selects homologation; any other value, including
            // empty, means production.
            bool empresaEstaEmHomologacao = (ConfiguracaoGeral.S_HOMOLOGACAOCONSULTORIATRIBUTARIA == "1");

            if (empresaEstaEmHomologacao)
            {
                i_cabecalho.amb = EnumTipoDeAmbiente.Homologacao;
            }
            else
            {
                i_cabecalho.amb = EnumTipoDeAmbiente.Producao;
            }

            i_cabecalho.cnpj = empresa.Cnpj;

            i_cabecalho.cnae = empresa.Cnae.ToString();

            // The regime code is parsed as a member name or number of EnumSiglaRegimeTributario;
            // an unknown code makes Enum.Parse throw.
            i_cabecalho.regimeTrib = ObtenhaSiglaRegimeTributario(empresa.TipoRegEmp).ToString();

            i_cabecalho.crt = (EnumCodigoRegimeTributario)empresa.RegimeTrib;

            // A blank special regime is sent as "N".
            i_cabecalho.regimeEspecial =string.IsNullOrWhiteSpace(empresa.SiglaRegimeEspecial)? "N" : empresa.SiglaRegimeEspecial ;

            // The "S" regime sends no faixa code; every other regime sends CodFaixaImendes.
            if (i_cabecalho.regimeTrib == "S")
            {
                i_cabecalho.codFaixa = string.Empty;
            }
            else
            {
                i_cabecalho.codFaixa = empresa.CodFaixaImendes.ToString();

            }

            uf.Add(empresa.UF);

            return i_cabecalho;

        }

        public void AdicioneProdutoNaListaDeConsultas(produto produto)
        {
            this.produto.Add(produto);
        }

        /// <summary>
        /// Casting the enum's numeric value to char yields the one-letter code that is compared
        /// with "S" above.
        /// </summary>
        private char ObtenhaSiglaRegimeTributario(string tipoRegimeEmpresa)
        {
            EnumSiglaRegimeTributario tipoRegimeTributario = (EnumSiglaRegimeTributario)Enum.Parse(typeof(EnumSiglaRegimeTributario), tipoRegimeEmpresa);
            return (char)tipoRegimeTributario;
        }

        public int ObtenhaTotalDeProdutosParaEnvio()
        {
            return produto.Count;
        }

        public List<produto> ObtenhaListaDeProdutosParaEnviar()
        {
            return produto;
        }
    }

    /// <summary>
    /// One product line of the request; all four fields come from the constructor.
    /// </summary>
    public class produto
    {
        public produto(string codigo, string codIMendes, string descricao, EnumTipoDeCodigo tipoCodigo)
        {
            this.codigo = codigo;
            this.codIMendes = codIMendes;
            this.descricao = descricao;
            this.tipoCodigo = tipoCodigo;
        }

        public string codigo { get; set; }
        public string codIMendes { get; set; }
        public string descricao { get; set; }
        public EnumTipoDeCodigo tipoCodigo { get; set; }
    }

}
