/*
 * Declares an empty class, with no members, in the SPED block namespace.
 */
namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class BlocoPDadosBd
    {
    }
}
