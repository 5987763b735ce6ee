using System;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using System.IO;

namespace EvveTia.Classes.Convenio
{
    public class Geral
    {
        
        #region Propriedades
        public int LojaAtual { get; set; }
        private static int _lojaConfig;
        public ComprasConvenio _Comp = new ComprasConvenio();
        public EvveTia.Classes.Geral.Cidades _Cid = new EvveTia.Classes.Geral.Cidades();
        public Convenio _Empre = new Convenio();
        public FaturasConvenio _Fat = new FaturasConvenio();
        public Conveniados _Conv = new Conveniados();
        public _Usuario _Usr = new _Usuario();
        #endregion

        public Geral()
        {
            // Without the settings file nothing is configured, and LojaAtual stays 0.
            if (System.IO.File.Exists(@"C:\SOLDAREN\SitePBM.xml"))
            {
                // Runs once per process: once StringConnection is set, later instances skip the
                // file and reuse the stored store code.
                if(string.IsNullOrEmpty(AcessoDados.DAL.StringConnection))
                {
                //DESERIALIZA O ATUALIZADOR:
                    Atualizador _atzconfig = EvveTia.Atualizador.LoadFromFile(@"C:\SOLDAREN\SitePBM.xml");
                    // The OLE DB provider clause is removed for the connection string; when no
                    // Initial Catalog is present, SoldarenNew is appended.
                    AcessoDados.DAL.StringConnection = _atzconfig.Conexao.Replace("Provider=SQLOLEDB.1;", "") + (_atzconfig.Conexao.ToUpper().Contains("INITIAL") ? "" : ";Initial Catalog=SoldarenNew");
                    _lojaConfig = _atzconfig.CodEmpresa;
                    EvveTia.Geral.UsaReplicSiteConv = System.IO.File.Exists("c:\\SOLDAREN\\Replic\\Conexoes.xml");
                    // Stops HTTP requests from sending the Expect: 100-continue header.
                    System.Net.ServicePointManager.Expect100Continue = false;
                    // The web service URL comes from sqlProdutos uppercased, with WSSNGPC.ASMX
                    // swapped for WsGeral.asmx.
                    EvveTia.Classes.AcessoDados.DAL.Replic.Url = _atzconfig.sqlProdutos.ToUpper().Replace("WSSNGPC.ASMX", "WsGeral.asmx");
                    // This Replace only matches because Replic.Url is uppercased first, then its
                    // path is swapped for the integrator service.
                    EvveTia.Classes.AcessoDados.DAL.WsIntegra.Url = EvveTia.Classes.AcessoDados.DAL.Replic.Url.ToUpper().Replace("/SNGPC/WS/WSGERAL.ASMX", "/WSPBM/WS/WsIntegrador.asmx");
                }
                LojaAtual = _lojaConfig;
            }
        }
    }
}
