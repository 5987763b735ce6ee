/*
 * Declares the invoice direction choice and the PIS/COFINS CST codes, whose values equal the
 * numeric codes, so (int)EnumCstPisCofins.Cst49 gives 49.
 */
namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// Values come from declaration order: TODAS 0, ENTRADA 1, SAIDA 2.
    /// </summary>
    public enum TipoNota { TODAS, ENTRADA, SAIDA }

    /// <summary>The PIS/COFINS tax situation codes (CST) of the NF-e tables.</summary>
    public enum EnumCstPisCofins { Cst01 = 1, Cst02 = 2, Cst03 = 3, Cst04 = 4, Cst05 = 5, Cst06 = 6, Cst07 = 7, Cst08 = 8, Cst09 = 9, Cst49 = 49, Cst50 = 50, Cst51 = 51, Cst52 = 52, Cst53 = 53, Cst54 = 54, Cst55 = 55, Cst56 = 56, Cst60 = 60, Cst61 = 61, Cst62 = 62, Cst63 = 63, Cst64 = 64, Cst65 = 65, Cst66 = 66, Cst67 = 67, Cst70 = 70, Cst71 = 71, Cst72 = 72, Cst73 = 73, Cst74 = 74, Cst75 = 75, Cst98 = 98, Cst99 = 99 }
}
