/*
 * Declares RP, an internal class in the Caixa namespace with no members.
 */
using DalviZa;

namespace EvveTia.Classes.Caixa
{
    class RP
    {
    }
}
