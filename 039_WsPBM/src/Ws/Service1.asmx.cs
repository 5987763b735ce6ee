/*
 * SOAP endpoint whose methods mostly build a fresh PBM-layer object per call and pass its result
 * straight back. Authorization calls pick a provider implementation with GetAutorizador from the
 * Convenio number, run one step on the Autorizacao passed by ref, and return it with Mensagem
 * filled. The confirm and print-confirm steps also save it as a pre-sale. Manager and update-date
 * state lives in Statica's static members.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Security.Cryptography;
using System.Text;
using System.Web.Services;
using PBM;
using PBM.Gerenciadores;
using WsPBM.Gerenciadores;

namespace WsPBM.Ws
{
    [WebService(Namespace = "http://tempuri.org/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.ComponentModel.ToolboxItem(false)]
    public class Service1 : WebService
    {
        [WebMethod]
        public List<ProdAutorizacao> ListaProdutos()
        {
            _Produtos Prod = new _Produtos();
            return Prod.ListaProdutos();
        }
        /// <summary>
        /// True when the caller's date is later than Statica.DtAtualizacaoProd; while that field
        /// holds its default DateTime.MinValue, any later date gives true.
        /// </summary>
        [WebMethod]
        public bool HouveAtualizacao(DateTime DtProd)
        {
            return DtProd > Statica.DtAtualizacaoProd;
        }
        [WebMethod]
        public ProdAutorizacao BuscaProduto(string Codigo)
        {
            _Produtos Prod = new _Produtos();
            return Prod.BuscaProduto(Codigo);
        }
        [WebMethod]
        public Autorizacao BuscaAutorizacao(long Numero)
        {
            _PreVenda preV = new _PreVenda();
            return preV.BuscarPreVenda(Numero);
        }
        /// <summary>
        /// Only the SHA-1 hex form of Senha, in the same format as Statica.CriptografarSHA1, is
        /// passed on to _Usuario.
        /// </summary>
        [WebMethod]
        public bool ValidaUsuario(string Login, string Senha, out string Tipo)
        {
            _Usuario User = new _Usuario();
            return User.ValidaUsr(Login, this.Criptografar(Senha), out Tipo);
        }
        [WebMethod]
        public List<string> RetornaUsuarios()
        {
            _Usuario User = new _Usuario();
            return User.RetornaUsrs();
        }
        [WebMethod]
        public List<Autorizacao> PesquisaPreVendas()
        {
            _PreVenda preV = new _PreVenda();
            return preV.PesquisaPreVendas();
        }
        [WebMethod]
        public List<Autorizacao> PesquisaVendas(string Status, DateTime DataIni, DateTime DataF)
        {
            _PreVenda preV = new _PreVenda();
            return preV.PesquisaPreVendas(Status, DataIni, DataF);
        }
        [WebMethod]
        public List<Autorizacao> ListaPreVendas()
        {
            _PreVenda preV = new _PreVenda();
            return preV.ListaPreVendas();
        }
        [WebMethod]
		public Int64 GravaPreVendas(Autorizacao Aut)
        {
            _PreVenda preV = new _PreVenda();
            return preV.GravaPreVenda(Aut);
        }
        [WebMethod]
        public bool GravaEntrega(DadosEntrega entrega)
        {
            _PreVenda preV = new _PreVenda();
            // A null entrega short-circuits to false without reaching _PreVenda; GravaDevolucao
            // and GravaFechamento follow the same pattern.
            return entrega != null && preV.GravaEntrega(entrega);
        }
        [WebMethod]
        public bool GravaDevolucao(DadosDevolucao devolucao)
        {
            _PreVenda preV = new _PreVenda();
            return devolucao != null && preV.GravaDevolucao(devolucao);
        }
        [WebMethod]
        public void GravaProdPreVenda(Int64 numPrevenda, List<ProdAutorizacao> produtos)
        {
            _Produtos Prod = new _Produtos();
            Prod.GravaProdPreVenda(numPrevenda, produtos);
        }
        [WebMethod]
        public bool GravaFechamento(List<DadosFechamento> fechamentos)
        {
            _PreVenda preV = new _PreVenda();
            return fechamentos != null && preV.GravaFechamento(fechamentos);
        }
        [WebMethod]
        public void GravaPVLocal(Autorizacao Aut, int NumLoja)
        {
 
        }
        [WebMethod]
        public void ConsultaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            // An unknown Convenio makes GetAutorizador return null, so this call throws and the
            // client gets a SOAP fault. Only Inicializa and FechaDia catch that and return false.
            PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
            string Mens;
            Conv.ConsultaAutorizacao(ref Aut, out Mens );
            // Appending an empty string turns a null message into "" before it is copied to Aut.
            Mens = Mens + "";
            Aut.Mensagem = Mens;
        }
        [WebMethod]
        public void SolicitaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
            string Mens;
            Conv.SolicitaAutorizacao(ref Aut, out Mens);
            Mens = Mens + "";
            Aut.Mensagem = Mens;
        }
        [WebMethod]
        public void ConfirmaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
            string Mens;
            // The confirmation result is stored on Aut, and the pre-sale is saved whether or not
            // confirmation succeeded.
            Aut.Autorizada = Conv.ConfirmaAutorizacao(ref Aut, out Mens);
            _PreVenda preV = new _PreVenda();
            preV.GravaPreVenda(Aut);
            Aut.Mensagem = Mens ?? string.Empty;
            
        }
        [WebMethod]
        public void ConfirmaImpAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
            string Mens;
            Conv.ConfirmaImpressao( ref Aut, out Mens );
            _PreVenda preV = new _PreVenda();
            preV.GravaPreVenda(Aut);
            Mens = Mens + "";
            Aut.Mensagem = Mens;
        }
        [WebMethod]
        public void CancelaAutorizacao(int Convenio, ref Autorizacao Aut)
        {
            PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
            string Mens;
            Conv.CancelaAutorizacao(ref Aut, out Mens);
            // Here Mens is copied as returned, so Mensagem can be null after this step.
            Aut.Mensagem = Mens;
        }
		        [WebMethod]
        public bool Inicializa(int Convenio)
        {
            try
            {
                PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
                return Conv.Inicializar();
            }
            catch {
                return false;
            }
        }
        [WebMethod]
        public bool FechaDia(int Convenio)
        {
            try
            {
                PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
                return Conv.Fechar();
            }
            catch
            {
                return false;
            }
        }
        [WebMethod]
        public List<Convenio> ListaConvenios(int Convenio)
        {
            PBM.Gerenciadores.PBM Conv = GetAutorizador(Convenio);
            return Conv.BuscaConvenios();            
        }

        [WebMethod]
        public long GetProxTrans()
        {
            _PreVenda preV = new _PreVenda();
            return preV.GetProxNSU();            
        }

        [WebMethod]
        public void AtualizarDados()
        {
            
        }

        [WebMethod]
        public void SetarGerente(int CodEmpresa, string LoginG)
        {
            // Each call builds a new Statica, but the manager login it caches is static, so all
            // requests share it.
            Statica stat = new Statica();
            stat.SetarGerente(CodEmpresa, LoginG);
        }

        [WebMethod]
        public string BuscaGerente(int CodEmpresa)
        {
            Statica stat = new Statica();
            return stat.BuscarGerente(CodEmpresa);
        }

        [WebMethod]
        public string ConnectionString()
        {
            // Returns the persistence connection string with credential keys removed.
            // DbConnectionStringBuilder matches keys case-insensitively and Remove ignores absent
            // keys, so entries such as Data Source and Initial Catalog remain while user and
            // password entries go.
            _Persistencia persis = new _Persistencia();
            DbConnectionStringBuilder builder = new DbConnectionStringBuilder();
            builder.ConnectionString = persis.strconexao;
            foreach (string chave in new[] { "Password", "Pwd", "User ID", "UID", "User" })
                builder.Remove(chave);
            return builder.ConnectionString;
        }

		/// <summary>
		/// Maps convenio codes 1 to 9 to a new provider instance on every call; any other number
		/// yields null.
		/// </summary>
		private PBM.Gerenciadores.PBM GetAutorizador(int Convenio)
        {
			switch (Convenio) {
				case 1:
					return new _FarmPop();
				case 2:
					return new _Epharma();
				case 3:
					return new _Orizon();
				case 4:
					return new _PharmaSystem();
				case 5:
					return new _VidaLink();
				case 6:
					return new _TrnCentre();
				case 7:
					return new _Pfizer();
				case 8:
					return new _FuncionalCard();
				case 9:
					return new _BigConnecta();
				default:
					return null;
			}
        }

        /// <summary>
        /// Produces the same hyphenated uppercase hex text as Statica.CriptografarSHA1, so both
        /// methods give equal hashes for the same password.
        /// </summary>
        private string Criptografar(string Senha)
        {
            SHA1 Sha = new SHA1Managed();
            byte[] bSenha = Encoding.UTF8.GetBytes(Senha);
            byte[] hash = Sha.ComputeHash(bSenha);
            return BitConverter.ToString(hash);
        }
    }
}
