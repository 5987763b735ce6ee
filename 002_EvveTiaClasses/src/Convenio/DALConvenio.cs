/*
 * Sets up the agreement data layer and points the shared data-access statics at one database and
 * its web services. The constructor first creates the helper objects exposed as properties, then
 * reads SitePBM.xml from C:\SOLDAREN. It decrypts that file's connection string, drops the
 * provider and catalog entries and fixes the catalog, then derives the service URLs. The results
 * go into static members: DAL, DataBaseHelper, Geral.UsaReplicSiteConv and GerenciadorStatico.
 * Constructing an instance therefore reconfigures data access for the whole process, and code that
 * runs later reads those values.
 */
using System;
using System.IO;
using EvveTia.Classes.Geral;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using DalviZa;
namespace EvveTia.Classes.Convenio
{
    public class DALConvenio
    {
        const string NOME_SITEPBM = "SitePBM.xml";
        const string NOME_CONEXOES = "Conexoes.xml";
        public DALConvenio()
        {
            Cidades = new Cidades();
            // Only ComprasConvenio receives this instance; the other helpers are created without
            // it.
            this.ComprasConvenio = new ComprasConvenio(this);
            this.Conveniados = new Conveniados();
            this.Convenio = new Convenio();
            this.FaturasConvenio = new FaturasConvenio();
            this.Usuario = new _Usuario();
            String caminho = "C:\\SOLDAREN";

            // Without SitePBM.xml in C:\SOLDAREN nothing else is set up, and the connection, store
            // and service URLs are left as they were.
            if (!File.Exists(Path.Combine(caminho, NOME_SITEPBM)))
            {
                return;
            }

            Atualizador LT_DadosTemp = Atualizador.LoadFromFile(Path.Combine(caminho, NOME_SITEPBM));

            // Replace is case-sensitive, so the provider token is removed only when it is spelled
            // exactly "Provider=SQLOLEDB.1;".
            String Concetor = Classes.Config.Criptografia.DecryptPassword(LT_DadosTemp.Conexao).Replace("Provider=SQLOLEDB.1;", String.Empty);
            // The catalog entry is cut out up to and including its ';' so soldarenNEW can be
            // appended as the only catalog.
            int Aberto = Concetor.ToUpper().IndexOf("INITIAL CATALOG=");
            if (Aberto >= 0)
            {
                // The removed text is copied character by character from the original string, so
                // Replace matches it in its original case even though the search ran on an
                // upper-cased copy. "Data Source=x;Initial Catalog=abc;User Id=u" yields "Initial
                // Catalog=abc;", leaving "Data Source=x;User Id=u". A catalog entry with no ';'
                // after it is taken to the end of the string.
                String BancoRemover = Concetor[Aberto].ToString();
                while (Aberto + 1 < Concetor.Length)
                {
                    Aberto = Aberto + 1;
                    BancoRemover = BancoRemover + Concetor[Aberto].ToString();
                    if (Concetor[Aberto] == ';')
                    {
                        break;
                    }
                }
                Concetor = Concetor.Replace(BancoRemover, String.Empty);
            }
            DAL.StringConnection = Concetor + ";Initial Catalog=soldarenNEW";
            LojaAtual = LT_DadosTemp.CodEmpresa;
            // True only when Conexoes.xml exists in the Replic subfolder.
            Classes.Geral.Geral.UsaReplicSiteConv = File.Exists(Path.Combine(caminho + "\\Replic", NOME_CONEXOES));
            // Upper-casing first lets the replacement match any casing: "/sngpc/ws/WsSngpc.asmx"
            // becomes "/SNGPC/WS/WsGeral.asmx".
            DAL.Replic.Url = LT_DadosTemp.sqlProdutos.ToUpper().Replace("WSSNGPC.ASMX", "WsGeral.asmx");
            // The previous URL is upper-cased again, so "/SNGPC/WS/WSGERAL.ASMX" is found and
            // swapped for the integrator path; URLs without that path stay unchanged but
            // upper-case.
            DAL.WsIntegra.Url = DAL.Replic.Url.ToUpper().Replace("/SNGPC/WS/WSGERAL.ASMX", "/WSPBM/WS/WsIntegrador.asmx");
            // Assigned after DAL.StringConnection, so DataBaseHelper gets the rewritten string
            // with the fixed catalog.
            DataBaseHelper.UrlBanco = AcessoDados.DAL.StringConnection;
            DataBaseHelper._conexoesReplicacoes = ConexaoReplicacao.GetListConexaoReplic();
            // FaturasConvenio.FecharFaturaAvulsa reads this static store number when it writes
            // remainder purchases.
            GerenciadorStatico.NumeroLoja = LojaAtual;

        }



        public Cidades Cidades
        {
            get;
            private set;
        }

        public ComprasConvenio ComprasConvenio
        {
            get;
            private set;
        }

        public Conveniados Conveniados
        {
            get;
            private set;
        }
        public Convenio Convenio
        {
            get;
            private set;
        }

        public FaturasConvenio FaturasConvenio
        {
            get;
            private set;
        }

        /// <summary>
        /// Left at 0 when SitePBM.xml is missing; setting it later does not update
        /// GerenciadorStatico.NumeroLoja.
        /// </summary>
        public int LojaAtual
        {
            get;
            set;
        }

        public _Usuario Usuario
        {
            get;
            private set;
        }
    }
}
