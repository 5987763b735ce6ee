using System;


namespace EvveTia.Classes.AcessoDados
{
    /// <summary>
    /// Classe com propriedades customizados de mapeamento Objeto-Relacional
    /// </summary>
    public class Database : System.Attribute
    {
        public string DatabaseName { get; set; }

        public Database()
        {
            // The trailing ".." joins the database name to the table name in SQL Server's
            // database..table form.
            DatabaseName = "SoldarenNEW.."; //SEMPRE NO PADRÃO DO SQLSERVER SE ACABAR SEM O PONTO POR EXEMPLO A BASE DE DADOS COMO: SoldarenNEW. DA ERRO AO EXECUTAR QUERY
        }
    }
}
