/*
 * Runs before each iMendes request. It checks that a store is selected and that the company record
 * has a CNPJ, a regime, iMendes data and a CNAE. The first failing check throws
 * ValidacaoImendesException with a message saying what to fix.
 */
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.iMendes
{
    public class ValidadorDeDadosImendes
    {
        public static void ValideDadosParaConsultarImendes()
        {
            // Store number 0 means no store is selected, so the company data is never loaded.
            if (Geral.Geral.NumeroLoja == 0)
            {
                throw new ValidacaoImendesException("Selecione uma Empresa");             
            }
            ValideDadosObrigatoriosNoCadastroImendes(Geral.Geral.NumeroLoja);

        }

        private static void ValideDadosObrigatoriosNoCadastroImendes(int codEmpresa)
        {
   
        EmpresaNf empresa = EmpresaNf.GetFindEmpresa(codEmpresa);

            if (string.IsNullOrEmpty(empresa.Cnpj))
            {
                throw new ValidacaoImendesException("Verifique o CNPJ no cadastro da empresa.");
            }

            // Only negative regime codes are rejected; 0 passes.
            if (empresa.RegimeTrib < 0)
            {
                throw new ValidacaoImendesException("Verifique as informações referentes ao Regime Tributário selecionado no cadastro da empresa.");
            }

            if (string.IsNullOrEmpty(empresa.CodFaixaImendes.ToString()) ||
                string.IsNullOrEmpty(empresa.TipoRegEmp))
            {
                throw new ValidacaoImendesException("Verifique as informações inseridas no cadastro das informações do IMendes.");
            }

            // A CNAE of zero or below is rejected, so the default 0 fails this check.
            if (string.IsNullOrEmpty(empresa.Cnae.ToString()) || empresa.Cnae <= 0)
            {
                throw new ValidacaoImendesException("Verifique as informações do CNAE no cadastro de empresa.");
            }

        }
    }
}
