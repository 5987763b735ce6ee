namespace EvveTia.Classes.SpedFiscal.Blocos
{
    /// <summary>
    ///   Struct auxiliar contendo informações de ajuste/documentos de arrecadação para geração dos registros E200 e E210.
    /// </summary>
    public struct SpedRegE200eE210
    {
        /// <summary>
        /// Holds the state code used to group the substitution amounts for the E200 and E210
        /// records.
        /// </summary>
        public string UF { get; set; }
        public decimal ValorSubstTrib { get; set; }
        public decimal ValorRetSubstTrib { get; set; }
    }
}
