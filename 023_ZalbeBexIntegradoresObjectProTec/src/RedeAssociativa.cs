/*
 * Names the associated networks; GetRedeAssociada matches these values to choose address and
 * token.
 */
namespace ZalbeBex.Integradores.ObjectProTecnologia
{
    public enum RedeAssociativa
    {
        RedeSomaDrogarias = 0,
        RedeOmega = 1,
        GrupoMultifarma = 2,
        RedeSmallFarmaDrogaris = 3,
        RedeUsifarma = 4,
    }
}
