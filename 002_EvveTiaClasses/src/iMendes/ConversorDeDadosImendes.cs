/*
 * For a Simples Nacional store, PIS CST "04" and "06" pass through, "01" becomes "49" and other
 * codes are unchanged; for other regimes the input comes back as given.
 */
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.iMendes
{
    public class ConversorDeDadosImendes
    {
        public static string ConvertaCSTPisDoSimplesNacional(string cstRetornado)
        {
            if (EmpresaNf.GetFindEmpresa(Geral.Geral.NumeroLoja).TipoRegEmp == "SimplesNacional")
            {
                if (cstRetornado == "04" || cstRetornado == "06")
                    return cstRetornado; 

                if (cstRetornado == "01" || cstRetornado == "06")
                    cstRetornado = "49";
            }

            return cstRetornado;
        }
    }
}
