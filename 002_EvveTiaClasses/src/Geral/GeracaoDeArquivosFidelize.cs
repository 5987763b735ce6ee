/*
 * Declares an empty class with only a parameterless constructor.
 */
namespace EvveTia.Classes.Geral
{
    public class GeracaoDeArquivosFidelize
    {
        #region Construtor & membros
        public GeracaoDeArquivosFidelize()
        {
        }
        #endregion
    }
}
