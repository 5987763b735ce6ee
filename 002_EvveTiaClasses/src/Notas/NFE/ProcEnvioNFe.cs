/*
 * Declares a class that holds no state and only has a parameterless constructor that does nothing.
 */
namespace EvveTia.Classes.Notas.NFE  
{
    public class ProcEnvioNFe
    {
        public ProcEnvioNFe()
        { }
    }
}
