/*
 * Calls a SOAP service synchronously. Each method packs its arguments, in parameter order, into an
 * object array and passes it with the operation name to SoapHttpClientProtocol.Invoke. It then
 * casts the first element of the returned array. For operations with a ref Autorizacao, that first
 * element is the updated Autorizacao, and it replaces the caller's reference. The completed-event
 * argument classes below read a results array the same way, through a shared base that checks for
 * an error or cancellation before reading element zero.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.Web.Services;
using System.Web.Services.Protocols;
using PBM;

namespace SolraRex.ApiWsPbms
{
    /// <summary>
    /// Client proxy of 039_WsPBM's Ws/Service1.asmx (namespace http://tempuri.org/) for the methods the
    /// delegates of Conexao.cs name and the service has. Its address is the app setting "SolraRex.ApiWsPbms.Url".
    /// </summary>
    [WebServiceBinding(Name = "Service1Soap", Namespace = "http://tempuri.org/")]
    public class Service1 : SoapHttpClientProtocol
    {
        /// <summary>
        /// If the key is absent, the ?. leaves Url null, so a caller must set Url before making any
        /// call.
        /// </summary>
        public Service1()
        {
            // Read from the exe configuration: under Mono the base constructor switches AppSettings to System.Web's.
            Url = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings["SolraRex.ApiWsPbms.Url"]?.Value;
        }

        /// <summary>
        /// The operation returns nothing, so the array Invoke gives back is ignored.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/AtualizarDados")]
        public void AtualizarDados() => Invoke("AtualizarDados", new object[0]);

        /// <summary>
        /// Invoke returns the return value first, then any out or ref values; element zero is
        /// therefore the Autorizacao the service sent back.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/BuscaAutorizacao")]
        public Autorizacao BuscaAutorizacao(long Numero) => (Autorizacao)Invoke("BuscaAutorizacao", new object[] { Numero })[0];

        [SoapDocumentMethod("http://tempuri.org/BuscaGerente")]
        public string BuscaGerente(int CodEmpresa) => (string)Invoke("BuscaGerente", new object[] { CodEmpresa })[0];

        [SoapDocumentMethod("http://tempuri.org/BuscaProduto")]
        public ProdAutorizacao BuscaProduto(string Codigo) => (ProdAutorizacao)Invoke("BuscaProduto", new object[] { Codigo })[0];

        /// <summary>
        /// The operation has no return value, so element zero of Invoke's result is the ref
        /// parameter's new value. The caller's variable then points at the deserialized
        /// Autorizacao, not at the object it passed in. The three confirm and consult methods below
        /// follow the same pattern.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/CancelaAutorizacao")]
        public void CancelaAutorizacao(int Convenio, ref Autorizacao Aut) => Aut = (Autorizacao)Invoke("CancelaAutorizacao", new object[] { Convenio, Aut })[0];

        [SoapDocumentMethod("http://tempuri.org/ConfirmaAutorizacao")]
        public void ConfirmaAutorizacao(int Convenio, ref Autorizacao Aut) => Aut = (Autorizacao)Invoke("ConfirmaAutorizacao", new object[] { Convenio, Aut })[0];

        [SoapDocumentMethod("http://tempuri.org/ConfirmaImpAutorizacao")]
        public void ConfirmaImpAutorizacao(int Convenio, ref Autorizacao Aut) => Aut = (Autorizacao)Invoke("ConfirmaImpAutorizacao", new object[] { Convenio, Aut })[0];

        /// <summary>
        /// Returns the string the service sends. Nothing here stores it or applies it to a
        /// connection.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/ConnectionString")]
        public string ConnectionString() => (string)Invoke("ConnectionString", new object[0])[0];

        [SoapDocumentMethod("http://tempuri.org/ConsultaAutorizacao")]
        public void ConsultaAutorizacao(int Convenio, ref Autorizacao Aut) => Aut = (Autorizacao)Invoke("ConsultaAutorizacao", new object[] { Convenio, Aut })[0];

        /// <summary>
        /// The cast is an unboxing, so the service's result must arrive as a bool. The other bool
        /// methods below are read the same way.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/FechaDia")]
        public bool FechaDia(int Convenio) => (bool)Invoke("FechaDia", new object[] { Convenio })[0];

        /// <summary>
        /// The cast is an unboxing, so the value must come back as a long, matching the declared
        /// return type.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetProxTrans")]
        public long GetProxTrans() => (long)Invoke("GetProxTrans", new object[0])[0];

        [SoapDocumentMethod("http://tempuri.org/GravaDevolucao")]
        public bool GravaDevolucao(DadosDevolucao devolucao) => (bool)Invoke("GravaDevolucao", new object[] { devolucao })[0];

        [SoapDocumentMethod("http://tempuri.org/GravaEntrega")]
        public bool GravaEntrega(DadosEntrega entrega) => (bool)Invoke("GravaEntrega", new object[] { entrega })[0];

        /// <summary>
        /// The whole array is sent as one argument. Element zero of the reply is the single bool
        /// result.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GravaFechamento")]
        public bool GravaFechamento(DadosFechamento[] fechamentos) => (bool)Invoke("GravaFechamento", new object[] { fechamentos })[0];
    }

    /// <summary>Completed-event arguments holding the first result of a call.</summary>
    public abstract class ResultadoCompletedEventArgs : AsyncCompletedEventArgs
    {
        /// <summary>
        /// The values the call returned, in Invoke's order. Only element zero is ever read.
        /// </summary>
        private readonly object[] results;

        /// <summary>
        /// Internal, so only code in this assembly builds these arguments. Error, cancellation and
        /// user state go to AsyncCompletedEventArgs.
        /// </summary>
        internal ResultadoCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        /// <summary>
        /// Shared reader behind every Result and Aut property. Each subclass only names the type T.
        /// </summary>
        protected T Resultado<T>()
        {
            // Throws if the call failed or was cancelled, so a failed call's results array is
            // never read.
            RaiseExceptionIfNecessary();
            // Unchecked cast of element zero. If the stored value is not a T, an
            // InvalidCastException is thrown at the caller's read.
            return (T)results[0];
        }
    }

    /// <summary>
    /// One subclass per operation. Each fixes T, so callers get a typed Result without casting.
    /// </summary>
    public class BuscaAutorizacaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal BuscaAutorizacaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public Autorizacao Result => Resultado<Autorizacao>();
    }

    public class BuscaGerenteCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal BuscaGerenteCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public string Result => Resultado<string>();
    }

    public class BuscaProdutoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal BuscaProdutoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public ProdAutorizacao Result => Resultado<ProdAutorizacao>();
    }

    /// <summary>
    /// For operations with a ref Autorizacao the property is named Aut, after the parameter it
    /// carries back, rather than Result.
    /// </summary>
    public class CancelaAutorizacaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal CancelaAutorizacaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public Autorizacao Aut => Resultado<Autorizacao>();
    }

    public class ConfirmaAutorizacaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal ConfirmaAutorizacaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public Autorizacao Aut => Resultado<Autorizacao>();
    }

    public class ConfirmaImpAutorizacaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal ConfirmaImpAutorizacaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public Autorizacao Aut => Resultado<Autorizacao>();
    }

    public class ConnectionStringCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal ConnectionStringCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public string Result => Resultado<string>();
    }

    public class ConsultaAutorizacaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal ConsultaAutorizacaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public Autorizacao Aut => Resultado<Autorizacao>();
    }

    public class FechaDiaCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal FechaDiaCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public bool Result => Resultado<bool>();
    }

    public class GetProxTransCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal GetProxTransCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public long Result => Resultado<long>();
    }

    public class GravaDevolucaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal GravaDevolucaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public bool Result => Resultado<bool>();
    }

    public class GravaEntregaCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal GravaEntregaCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public bool Result => Resultado<bool>();
    }

    public class GravaFechamentoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal GravaFechamentoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public bool Result => Resultado<bool>();
    }

    // Methods of a newer service that 039 lacks: their result type is not known here.
    public class ChecaStatusConexaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        /// <summary>
        /// Result is typed object, so a caller must cast it to whatever the service actually
        /// returns. The five classes below share this shape.
        /// </summary>
        internal ChecaStatusConexaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public object Result => Resultado<object>();
    }

    public class DeletarDevolucao1CompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal DeletarDevolucao1CompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public object Result => Resultado<object>();
    }

    public class DeletarDevolucao2CompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal DeletarDevolucao2CompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public object Result => Resultado<object>();
    }

    public class ExecutarComandoDeReplicacaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal ExecutarComandoDeReplicacaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public object Result => Resultado<object>();
    }

    public class GetPreVendaAutorizacaoDevolucaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal GetPreVendaAutorizacaoDevolucaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public object Result => Resultado<object>();
    }

    public class GetPreVendaAutorizacaoDevolucoesCompletedEventArgs : ResultadoCompletedEventArgs
    {
        internal GetPreVendaAutorizacaoDevolucoesCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public object Result => Resultado<object>();
    }

    public class GetPreVendaProdAutorizacaoDevolucaoCompletedEventArgs : ResultadoCompletedEventArgs
    {
        /// <summary>
        /// Construction is internal like its siblings, with all four values handed straight to the
        /// shared base.
        /// </summary>
        internal GetPreVendaProdAutorizacaoDevolucaoCompletedEventArgs(object[] r, Exception e, bool c, object u) : base(r, e, c, u) { }
        public object Result => Resultado<object>();
    }
}
