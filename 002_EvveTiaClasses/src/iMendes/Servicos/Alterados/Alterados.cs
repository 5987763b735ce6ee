/*
 * Configures a call to the ALTERADOS service. The constructor fixes the service and query types,
 * the service name and the data string, and the classes below give the shape of the response.
 */
using EvveTia.Classes.Geral;
using DalviZa.Util;
using System;
using System.Collections.Generic;

namespace EvveTia.Classes.iMendes.Servicos.Alterados
{
    public class Alterados : ServicoImendes, IServicoImendes
    {

        #region Obrigatorios
        public EnumTipoDeServicoIMendes enumTipoDeServicoImendes { get; set; }
        public EnumTipoDeConsultaIMendes enumTipoDeConsultaImendes { get; set; }
        #endregion Obrigatorios

        /// <summary>
        /// Read from configuration when the instance is created, before the constructor body runs,
        /// so it is ready for dados; a non-numeric setting throws at that point.
        /// </summary>
        readonly int LIMITE_DE_PRODUTOS_RETORNADOS = Convert.ToInt32(ConfiguracaoGeral.S_LIMITEMAXPRODUTOSCONSULTAIMENDES);


        public Alterados(EmpresaNf empresa)
        {
            enumTipoDeServicoImendes = EnumTipoDeServicoIMendes.Alterados;
            enumTipoDeConsultaImendes = EnumTipoDeConsultaIMendes.ConsultaEnviaRecebeDados;
            nomeServico = "ALTERADOS";
            // Pipe-separated CNPJ, state and limit, for example cnpj|SP|500.
            dados = $"{empresa.Cnpj}|{empresa.UF}|{LIMITE_DE_PRODUTOS_RETORNADOS}";
        }

    }

    #region RetornosImendesAlterados

    public class cabecalho
    {
        public string CNPJ { get; set; }
        public string produtosRetornados { get; set; }
        public string mensagem { get; set; }

    }

    public class produto
    {
        public string codigo { get; set; }
        public DateTime dtultcons { get; set; }
        public DateTime dtrev { get; set; }
    }

    public class RetornoConsultaAlterados
    {
        public cabecalho cabecalho { get; set; }
        public List<produto> produto { get; set; }
    }

    #endregion RetornosImendesAlterados
}
