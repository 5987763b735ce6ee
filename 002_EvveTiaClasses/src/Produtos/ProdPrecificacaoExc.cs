/*
 * Data class for pricing exceptions, mapped through the DataBase and Coluna attributes. Its
 * composite key is CodEmpresa, CodReferencia and TipoExcecao, and CodReferencia and MarkUp allow
 * null while PrecoReferencia is held as text.
 */
using System;
using DalviZa.Db;
namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// Armazena exceções, divergências
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdPrecificacaoExc
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa {
            get;
            set;
        }

        [Coluna(CHAVE_PRIMARIA = true)]
        public Nullable<int> CodReferencia {
            get;
            set;
        }

        public Nullable<float> MarkUp {
            get;
            set;
        }

        public string PrecoReferencia {
            get;
            set;
        }

        [Coluna(CHAVE_PRIMARIA = true)]
        public string TipoExcecao {
            get;
            set;
        }
    }
}
