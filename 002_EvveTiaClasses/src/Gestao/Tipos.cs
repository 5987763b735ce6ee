namespace EvveTia.Classes.Gestao
{
    /// <summary>Kind of a Farmácia Popular document image.</summary>
    public enum TipoDocumento { }
}
