/*
 * Holds the nested struct LinhasRel, which wraps a single text line.
 */
using EvveTia.Classes.Base;
using DalviZa.Db;

namespace EvveTia.Classes.Geral

{
    public class Struturas
    {
        public struct LinhasRel
        {
            public string Linha { get; set; }
        }
    }
}
