namespace EvveTia.Classes.SpedContrib
{
    /// <summary>Tax regime of the store for SPED Contribuições.</summary>
    public enum TipoEmpresaSpedContrib { LucroPresumido, LucroReal }
}
