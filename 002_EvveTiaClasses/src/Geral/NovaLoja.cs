namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Records which table was changed, in Tabela.
    /// </summary>
    public class NovaLoja
    {



        /// <summary>
        /// Campo para indicar qual tabela está modificada.
        /// </summary>
        public string Tabela { get; set; }

    }
}
