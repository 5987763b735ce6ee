/*
 * Lists the modules a terminal can enable; Caixa is the only one.
 */
namespace EvveTia.Classes.Geral
{
    public enum eModulos
    {
        Caixa
    }
}
