namespace EvveTia.Classes.SpedFiscal
{
    /// <summary>Tax regime of the store for SPED Fiscal.</summary>
    public enum TipoTributacaoEmpresa { Normal, SimplesNacional }
}
