// Stand-in for the outside PBM integration library: the authorisers. They talk to outside benefit
// services that cannot be had here, so each one grants nothing: it answers that the service is not reached.
using System.Collections.Generic;

namespace PBM.Gerenciadores
{
    public abstract class PBM
    {
        protected const string SemServico = "Autorizador indisponível";

        public virtual void ConsultaAutorizacao(ref Autorizacao Aut, out string Mens) { Mens = SemServico; }
        public virtual void SolicitaAutorizacao(ref Autorizacao Aut, out string Mens) { Mens = SemServico; }
        public virtual bool ConfirmaAutorizacao(ref Autorizacao Aut, out string Mens) { Mens = SemServico; return false; }
        public virtual bool ConfirmaImpressao(ref Autorizacao Aut, out string Mens) { Mens = SemServico; return false; }
        public virtual bool CancelaAutorizacao(ref Autorizacao Aut, out string Mens) { Mens = SemServico; return false; }
        public virtual bool Inicializar() { return false; }
        public virtual bool Fechar() { return false; }
        public virtual List<Convenio> BuscaConvenios() { return new List<Convenio>(); }
    }

    public class _FarmPop : PBM { }
    public class _Epharma : PBM { }
    public class _Orizon : PBM { }
    public class _PharmaSystem : PBM { }
    public class _VidaLink : PBM { }
    public class _TrnCentre : PBM { }
    public class _Pfizer : PBM { }
    public class _FuncionalCard : PBM { }
    public class _BigConnecta : PBM
    {
        private static string[] dadosConexao = { "", "", "" };

        public void RetornaDadosConexao(out string user, out string senha, out string rede)
        {
            user = dadosConexao[0]; senha = dadosConexao[1]; rede = dadosConexao[2];
        }

        public void GravaDadosConexao(string user, string senha, string rede) { dadosConexao = new[] { user, senha, rede }; }
        public List<Autorizacao> ObterTransacoesPendentes() { return new List<Autorizacao>(); }
        public List<Autorizacao> ObterPagamentos() { return new List<Autorizacao>(); }
        public List<Autorizacao> ObterAutorPagamentos(string CredId) { return new List<Autorizacao>(); }
        public List<Autorizacao> ConsultaAutorizacaoSite(string AutorId) { return new List<Autorizacao>(); }
        public List<tCartao> ConsultarCartao(string Filtro, string CodEmpresa) { return new List<tCartao>(); }
    }
}
