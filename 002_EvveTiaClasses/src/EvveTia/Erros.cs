/*
 * Shows a caught exception to the user as an information message that joins the exception text
 * with the routine name the caller passes in.
 */
using EvveTia.Classes.Geral;
using System;

namespace EvveTia
{
    public static class Erros
    {
        public static void ValidaErro(Exception ex, string Rotina)
        {
            Geral.Message.Show("O sistema gerou o seguinte erro: \n" + ex.Message + " \n "
                                         + "Na rotina: " + Rotina + "\n Sera gravado um log e enviado para a Contoso para correção.", 
                                         TipoMensagem.Information); 
        }
    }
}
