namespace EvveTia.Classes.Geral
{
    public enum TipoPbm { }

    public enum EnumTipoDeArquivosAuditoriaFinanceira { MOVIMENTACAO }

    public enum EnumEmpresasAuditoriaFarmaceutica { CLOSE_UP, IMS }

    /// <summary>Program module whose version a machine runs.</summary>
    public enum Modulo { }
}

namespace EvveTia.Classes.Geral.Interfaces
{
    /// <summary>Generator of the pharmaceutical audit files (Close-Up, IMS).</summary>
    public interface IGeracaoDeArquivosAuditoriaFarmaceutica
    {
    }
}

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Groups (Numero) of DETNEW..Enumeradores. The tree gives no group number for the boleto banks:
    /// BANCO_BOLETO must be set to the group that the database holds.
    /// </summary>
    public enum eEnumerador { BANCO_BOLETO = 0 }
}
