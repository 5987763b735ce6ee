/*
 * Checks the price a quantity gets from a product's multi-unit promotion tiers. The larger tier is
 * filled first, the remainder falls to the smaller tier, and the result comes back as a decimal
 * total.
 */
using System.Collections.Generic;
using EvveTia.Classes.Produtos;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>Product prices: multi-unit promotion tiers.</summary>
    public class ProdutosPrecosTests
    {
        [Fact]
        public void PromocaoMultipla_TakesTheLargestTierThatFitsBeforeTheSmallerOnes()
        {
            var faixas = new List<ProdPromocaoMult>
            {
                new ProdPromocaoMult { CodProduto = 7, PPromMultiplo = 1, PrecoPromocao = 10f },
                new ProdPromocaoMult { CodProduto = 7, PPromMultiplo = 3, PrecoPromocao = 24f }
            };

            // 4 units: one pack of 3 for 24.00 and one unit for 10.00.
            Assert.Equal(34.00m, ProdPromocaoMult.RetoraPrecoProm(new ProdutoGeral(), 4, faixas));
        }
    }
}
