namespace DalviZa
{
    /// <summary>Program-wide values the host sets at start-up.</summary>
    public static class GerenciadorStatico
    {
        /// <summary>Number of the store this program runs at.</summary>
        public static int NumeroLoja { get; set; }
    }
}

namespace DalviZa.Core
{
    /// <summary>The program-wide values under the name some callers use.</summary>
    public static class Geral
    {
        public static int NumeroLoja => GerenciadorStatico.NumeroLoja;
    }
}
