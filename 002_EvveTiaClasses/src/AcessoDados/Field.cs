/*
 * Attribute holding per-property mapping settings: column name, primary-key flag and other
 * markers. The constructor gives empty names and false flags, so only settings written in an
 * attribute usage differ.
 */
using System;

namespace EvveTia.Classes.AcessoDados
{
    /// <summary>
    /// Classe com propriedades customizados de mapeamento Objeto-Relacional
    /// </summary>
    public class Field : System.Attribute
    {
        public string FieldName { get; set; }
        public bool IsPrimaryKey { get; set; }
        public string FieldNFE { get; set; }
        public bool NotFieldSql { get; set; }
        public object FieldValue { get; set; }
        public bool NaoAtualizaNULL { get; set; }

        /// <summary>
        /// FieldValue stays null and NaoAtualizaNULL stays false, because the constructor leaves
        /// them unset.
        /// </summary>
        public Field()
        {
            FieldName = string.Empty;
            IsPrimaryKey = false;
            FieldNFE = string.Empty;
            NotFieldSql = false;
        }
    }
}
