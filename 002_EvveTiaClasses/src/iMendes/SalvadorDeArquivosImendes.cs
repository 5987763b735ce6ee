/*
 * Saves one request and its reply as two JSON files under IMendes, in a folder for the day and a
 * subfolder for the moment of the call, inside the current working directory. The file names carry
 * the service name.
 */
using EvveTia.Classes.Geral;
using System;
using System.Globalization;
using System.IO;

namespace EvveTia.Classes.iMendes
{
    public class SalvadorDeArquivosImendes
    {
        private static int _numSolicitacao = 1;
        public static void SalveArquivosEmJson(string envio, string retorno, EnumTipoDeServicoIMendes servico)
        {
            var cultureInfo = new System.Globalization.CultureInfo("pt-BR");
            string diretorioImendes = Path.Combine(Directory.GetCurrentDirectory(), "IMendes", $"{DateTime.Now.ToString("dd_MM_yyyy", cultureInfo)}");
            // The subfolder name has a resolution of one second. Two saves for the same service
            // within the same second share the folder, and File.WriteAllText overwrites the
            // earlier files.
            string nomeDiretorioDaSolicitacao = $"{"Solicitacao" + "_"}{DateTime.Now.ToString("dd_MM_yyyy_HH_mm_ss", cultureInfo)}";
            string diretorioEspecificoDaSolicitacao = Path.Combine(diretorioImendes, nomeDiretorioDaSolicitacao);            

            if (!Directory.Exists(diretorioEspecificoDaSolicitacao))
                Directory.CreateDirectory(diretorioEspecificoDaSolicitacao);

            File.WriteAllText($"{diretorioEspecificoDaSolicitacao}\\Envio_{servico.ToString()}.json", envio);
            File.WriteAllText($"{diretorioEspecificoDaSolicitacao}\\Retorno_{servico.ToString()}.json", retorno);

        }
    }
}
