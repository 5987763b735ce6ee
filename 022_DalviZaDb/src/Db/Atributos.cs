using System;

namespace DalviZa.Db
{
    /// <summary>
    /// Marks a property as a column. GetFields returns one instance per mapped property with
    /// NOME and VALOR filled in.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class Coluna : Attribute
    {
        public bool CHAVE_PRIMARIA { get; set; }
        public bool NAO_MAPEADA { get; set; }
        public bool NAO_ATUALIZA_NULO { get; set; }
        public string CAMPO_NFE { get; set; }
        public string NOME { get; set; }
        public object VALOR { get; set; }
    }

    /// <summary>
    /// Names the database prefix of a class ("DETNEW..") and, optionally, its table; without
    /// TABELA the class name is the table.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class DataBaseAttribute : Attribute
    {
        public string NOME { get; set; }
        public string TABELA { get; set; }
    }
}
