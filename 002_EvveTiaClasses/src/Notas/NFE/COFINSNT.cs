/*
 * Carries only a CST code string, with no logic of its own.
 */
namespace EvveTia.Classes.Notas.NFE {
    public class COFINSNT {
        public string CST { get; set; }
    }
}
