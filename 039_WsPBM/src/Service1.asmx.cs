/*
 * ASP.NET web service for products, user login, pre-sale records and PBM authorizations. Product,
 * pre-sale, user and connection data come from the shared managers on Statica (_Prod, _Pre, _Usr,
 * _Per), so the service instance holds no state of its own. Authorization methods pick a provider
 * with GetAutorizador from the convenio number and pass it the Autorizacao by ref. They then copy
 * the provider's message onto Aut.Mensagem. Confirmation and print confirmation also save the
 * updated Autorizacao through GravaPreVenda.
 */
using PBM;
using PBM.Gerenciadores;
using System;
using System.Collections.Generic;
using System.Text;
using System.Web;
using System.Web.Services;
using WsPBM.Gerenciadores;
using _Epharma = PBM.Gerenciadores._Epharma;
using _FarmPop = PBM.Gerenciadores._FarmPop;
using _Orizon = PBM.Gerenciadores._Orizon;
using _Pfizer = PBM.Gerenciadores._Pfizer;
using _PharmaSystem = PBM.Gerenciadores._PharmaSystem;
using _TrnCentre = PBM.Gerenciadores._TrnCentre;
using Statica = WsPBM.Gerenciadores.Statica;

namespace WsPBM
{
    [WebService(Namespace = "http://tempuri.org/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.ComponentModel.ToolboxItem(false)]
    public class Service1 : System.Web.Services.WebService
    {

        #region Produtos

        [WebMethod]
        public List<ProdAutorizacao> ListaProdutos()
        {
            return Statica._Prod.ListaProdutos();
        }

        [WebMethod]
        public bool HouveAtualizacao(DateTime DtProd)
        {
            // Strictly later only: a DtProd equal to the stored DtAtualizacaoProd gives false.
            return (DtProd > Statica.DtAtualizacaoProd);
        }

        [WebMethod]
        public ProdAutorizacao BuscaProduto(string Codigo)
        {
            return Statica._Prod.BuscaProduto(Codigo);
        }

        #endregion

        #region Autorizacao

        [WebMethod]
        public Autorizacao BuscaAutorizacao(long Numero)
        {
            return Statica._Pre.BuscarPreVenda(Numero);
        }

        #endregion

        #region Login

        [WebMethod]
        public bool ValidaUsuario(string Login, string Senha, out string Tipo)
        {
            // The password is hashed by Criptografar before the check, so stored passwords must
            // use the same dashed SHA-1 hex form.
            return Statica._Usr.ValidaUsr(Login, Criptografar(Senha), out Tipo);
        }

        [WebMethod]
        public List<string> RetornaUsuarios()
        {
            return Statica._Usr.RetornaUsrs();
        }

        #endregion 

        #region PreVenda

        [WebMethod]
        public List<Autorizacao> PesquisaPreVendas()
        {
            return Statica._Pre.PesquisaPreVendas();
        }

        [WebMethod]
        public List<Autorizacao> PesquisaVendas(string Status,DateTime DataIni,DateTime DataF)
        {
            // Uses the filtered PesquisaPreVendas overload, unlike PesquisaPreVendas, which calls
            // the overload with no arguments.
            return Statica._Pre.PesquisaPreVendas(Status, DataIni, DataF);
        }

        [WebMethod]
        public List<Autorizacao> ListaPreVendas()
        {
            return Statica._Pre.ListaPreVendas();
        }

        [WebMethod]
        public long GravaPreVendas(Autorizacao Aut)
        {
            return Statica._Pre.GravaPreVenda(Aut);
        }

        #endregion

        #region PBM

        [WebMethod]
        public void GravaPVLocal(Autorizacao Aut,int NumLoja)
        {
        }

        [WebMethod]
        public void ConsultaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            string msg = "";
            GetAutorizador(Convenio).ConsultaAutorizacao(ref Aut, out msg);
            // A null message becomes an empty string, so Mensagem is never left null after a
            // successful call.
            if (msg == null) msg = "";
            Aut.Mensagem = msg;
        }

        [WebMethod]
        public void SolicitaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            string msg = "";
            GetAutorizador(Convenio).SolicitaAutorizacao(ref Aut, out msg);
            if (msg == null) msg = "";
            Aut.Mensagem = msg;
        }

        [WebMethod]
        public void ConfirmaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            string msg = string.Empty;
            PBM.Gerenciadores.PBM pbm = GetAutorizador(Convenio);
            // Autorizada comes from the provider's return value, not from the message.
            Aut.Autorizada = pbm.ConfirmaAutorizacao(ref Aut, out msg);
            // The record is saved before Mensagem is set, so the saved copy does not carry this
            // call's message.
            Statica._Pre.GravaPreVenda(Aut);
            Aut.Mensagem = msg ?? string.Empty;
        }

        [WebMethod]
        public void ConfirmaImpAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            string msg = "";
            GetAutorizador(Convenio).ConfirmaImpressao(ref Aut, out msg);
            // Saved right after the provider call and before the message is normalized, as in
            // ConfirmaAutorizacao.
            Statica._Pre.GravaPreVenda(Aut);
            if (msg == null) msg = "";
            Aut.Mensagem = msg;
        }

        [WebMethod]
        public void CancelaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            string msg = "";
            GetAutorizador(Convenio).CancelaAutorizacao(ref Aut, out msg);
            // There is no null check here, so Mensagem can end up null, unlike the other
            // authorization calls.
            Aut.Mensagem = msg;
        }

        [WebMethod]
        public bool Inicializa(int Convenio)
        {
            // Any exception becomes false. This includes the one raised when GetAutorizador
            // returns null for an unmapped convenio.
            try
            {
                return GetAutorizador(Convenio).Inicializar();
            }
            catch
            {
                return false;
            }
        }

        [WebMethod]
        public bool FechaDia(int Convenio)
        {
            try
            {
                return GetAutorizador(Convenio).Fechar();
            }
            catch
            {
                return false;
            }
        }

        [WebMethod]
        public List<Convenio> ListaConvenios(int Convenio)
        {
            // Each provider returns its own convenio list; the int chooses which provider is
            // asked.
            return GetAutorizador(Convenio).BuscaConvenios();
        }

        #endregion

        [WebMethod]
        public long GetProxTrans()
        {
            // The next transaction number comes from the pre-sale manager's NSU sequence.
            return Statica._Pre.GetProxNSU();
        }

        [WebMethod]
        public void AtualizarDados()
        {
        }

        [WebMethod]
        public void SetarGerente(int CodEmpresa, string LoginG)
        {
            // Gerente logins are kept per company code in Statica and read back by BuscaGerente.
            Statica.SetarGerente(CodEmpresa, LoginG);
        }

        [WebMethod]
        public string BuscaGerente(int CodEmpresa)
        {
            return Statica.BuscarGerente(CodEmpresa);            
        }

        [WebMethod]
        public string ConnectionString()
        {
            // Only requests from the local machine get the connection string; remote callers get
            // an empty string.
            if (!Context.Request.IsLocal) return string.Empty;
            return Statica._Per.strconexao;
        }

        /// <summary>
        /// Casts the int to AutorizadorPBM and creates a new provider on every call, so nothing is
        /// shared between web calls here. Values without a case return null.
        /// </summary>
        private PBM.Gerenciadores.PBM GetAutorizador(int Convenio)
        {
            switch((AutorizadorPBM)Convenio)
            {
                case AutorizadorPBM.FarmaPop:
                    return new _FarmPop();
                case AutorizadorPBM.Epharma:
                    return new _Epharma();
                case AutorizadorPBM.Orizon:
                    return new _Orizon();
                case AutorizadorPBM.PharmaSyste:
                    return new _PharmaSystem();
                case AutorizadorPBM.VidaLink:
                    return new PBM.Gerenciadores._VidaLink();
                case AutorizadorPBM.TrnCenter:
                    return new _TrnCentre();
                case AutorizadorPBM.Pfizer:
                    return new _Pfizer();
                case AutorizadorPBM.Funcional:
                    return new PBM.Gerenciadores._FuncionalCard();
            }
            return null;
        }

        private string Criptografar(string Senha)
        {
            // SHA-1 of the UTF-8 bytes of Senha. A null Senha makes GetBytes throw.
            System.Security.Cryptography.SHA1Managed Sha1 = new System.Security.Cryptography.SHA1Managed();
            byte[] HashBytes = System.Text.Encoding.UTF8.GetBytes(Senha);

            // BitConverter.ToString writes uppercase hex pairs joined by dashes. A 20-byte SHA-1
            // hash gives 20×2 + 19 = 59 characters, such as "AB-12-…".
            return BitConverter.ToString(Sha1.ComputeHash(HashBytes));
        }
    }
}
