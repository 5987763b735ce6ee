namespace EvveTia.Classes.Notas.NFE

{
    /// <summary>
    /// The element names come from the property names, so the output uses ISSQNTot and RetTrib, not
    /// the type names.
    /// </summary>
    public class total
    {
        public ICMSTot ICMSTot { get; set; }
        public ISSQNtot ISSQNTot { get; set; }
        public retTrib RetTrib { get; set; }
    }
}
