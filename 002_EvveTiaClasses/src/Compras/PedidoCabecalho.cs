/*
 * Holds an order header mapped to DETNEW, with CodEmpresa and NumPedido as key. The constructor
 * starts every number at 0, every text as empty and both dates at today.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;

namespace EvveTia.Classes.Compras
{
    [DataBase(NOME = "DETNEW..")]
    class PedidoCabecalho
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int NumPedido { get; set; }
        public int CodLinha { get; set; }
        public string NomeLinha { get; set; }
        public int RA { get; set; }
        public int RB { get; set; }
        public int RC { get; set; }       
        public System.DateTime DataPedido { get; set; }
        public System.DateTime DataSugestao { get; set; }
        public string CodUniao { get; set; }
        public string UsrCad { get; set; }
        public int Status { get; set; }

        public PedidoCabecalho()
        {
            CodEmpresa = 0;
            NumPedido = 0;
            CodLinha = 0;
            NomeLinha = string.Empty;
            RA = 0;
            RB = 0;
            RC = 0;
            // The text carries only day, month and year, so the time of day from Now is not kept
            // in the value.
            DataPedido = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            DataSugestao = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            CodUniao = string.Empty;
            UsrCad = string.Empty;
            Status = 0;
        }
    }
}
