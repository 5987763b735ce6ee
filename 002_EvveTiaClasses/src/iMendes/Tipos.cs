namespace EvveTia.Classes.iMendes
{
    public enum EnumTipoDeConsultaIMendes { ConsultaEnviaRecebeDados, ConsultaRegrasFiscais }

    public enum EnumTipoDeServicoIMendes { ConsultaTributaria, Alterados, DescrProdutos, HistoricoAcesso, RemoveDevolvidos }

    /// <summary>A call to one iMendes service.</summary>
    public interface IServicoImendes
    {
        EnumTipoDeServicoIMendes enumTipoDeServicoImendes { get; set; }
        EnumTipoDeConsultaIMendes enumTipoDeConsultaImendes { get; set; }
    }
}

namespace EvveTia.Classes.iMendes.Envio
{
    public enum EnumTipoDeAmbiente { Producao = 1, Homologacao = 2 }

    /// <summary>Código de Regime Tributário (CRT) of the NF-e.</summary>
    public enum EnumCodigoRegimeTributario { SimplesNacional = 1, SimplesNacionalExcessoSublimite = 2, RegimeNormal = 3 }

    public enum EnumTipoDeCodigo { EAN, Interno }

    /// <summary>Tax regime of the store (EmpresaNf.TipoRegEmp) with the one-letter sign iMendes expects.</summary>
    public enum EnumSiglaRegimeTributario { SimplesNacional = 'S', LucroReal = 'L', LucroPresumido = 'P' }

    /// <summary>EmpresaNf.RegimeTrib (the NF-e CRT: 1 small company, 3 normal regime).</summary>
    public enum EnumRegimeTrib { MicroEmpresaOuEmpresaDePequenoPorte = 1 }
}
