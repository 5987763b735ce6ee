/*
 * Adds nothing to NFSaidaCab and reuses its inherited members unchanged.
 */
namespace EvveTia.Classes.Notas.NFE {
    public class NFCeCab : NFSaidaCab {

    }
}
