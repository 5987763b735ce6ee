/*
 * Enum of NFe process kinds, numbered implicitly from zero in declaration order.
 */
namespace EvveTia.Classes.Notas.NFE
{
    public enum TipoProcessoNFe
    {
        EnvioNFe
        , ConsultaSitNFe
        , CancelarNFe
        , ManifDest
        , CartaCorrecao
        , DownloadNFe
    }
}
