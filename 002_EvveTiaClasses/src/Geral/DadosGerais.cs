/*
 * Supplies code and description pairs for selection lists: a fixed list of freight modes, and the
 * states read through Cidades.ListarUfs.
 */
using System.Collections.Generic;

namespace EvveTia.Classes.Geral
{
    public class DadosGerais
    {
        public string Codigo { get; set; }
        public string Descricao { get; set; }
        /// <summary>
        /// Builds a new list on each call, so callers may change it freely. Its codes are the
        /// strings 0, 1 and 2.
        /// </summary>
        public static List<DadosGerais> GetModFrete()
        {
            List<DadosGerais> datagerais = new List<DadosGerais>
            {
                new DadosGerais { Codigo = "0", Descricao = "Por conta do Emitente" },
                new DadosGerais { Codigo = "1", Descricao = "Por conta do destinatário/remetente" },
                new DadosGerais { Codigo = "2", Descricao = "Por conta de Terceiros" },
            };
            return datagerais;
        }

        public static List<DadosGerais> GetUFEstados()
        {
            List<DadosGerais> datagerais = new List<DadosGerais>();

            var dt = new Cidades().ListarUfs();

            foreach (System.Data.DataRow item in dt.Rows)
            {
                // The UF column fills both Codigo and Descricao, so each item shows and returns
                // the same abbreviation.
                datagerais.Add(new DadosGerais { Codigo = item["UF"].ToString(), Descricao = item["UF"].ToString() });
            }

            return datagerais;
        }
    }
}
