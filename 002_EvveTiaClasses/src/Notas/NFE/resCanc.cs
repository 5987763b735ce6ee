/*
 * Adds nothing to resConsDest and shares its fields unchanged.
 */
namespace EvveTia.Classes.Notas.NFE {
    public class resCanc : resConsDest {
        
    }
}
