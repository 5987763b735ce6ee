/*
 * Data class for price bands, mapped through the DataBase and Coluna attributes. FaixaInicial,
 * FaixaFinal and TipoFaixa together form the key, and PrecoFinal is the only non-key value.
 */
using DalviZa.Db;
namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// Armazena faixas de preços
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdPrecificacaoFaixas
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public float FaixaInicial {
            get;
            set;
        }

        [Coluna(CHAVE_PRIMARIA = true)]
        public float FaixaFinal {
            get;
            set;
        }

        public float PrecoFinal {
            get;
            set;
        }

        [Coluna(CHAVE_PRIMARIA = true)]
        public string TipoFaixa {
            get;
            set;
        }
    }
}
