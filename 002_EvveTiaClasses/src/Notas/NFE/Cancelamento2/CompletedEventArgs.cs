/*
 * Carries the completion of an asynchronous cancellation call, holding the proxy's result array
 * alongside the base class's error, cancellation and state values.
 */
using System;
using System.ComponentModel;

namespace EvveTia.Classes.Notas.NFE.Cancelamento2
{
    /// <summary>Result of the asynchronous SOAP call (the returned XML node).</summary>
    public class nfeCancelamentoNF2CompletedEventArgs : AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal nfeCancelamentoNF2CompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public System.Xml.XmlNode Result
        {
            get
            {
                // A failed or cancelled call throws here, so results[0] is read only after
                // success; the reply node is that first element.
                RaiseExceptionIfNecessary();
                return (System.Xml.XmlNode)results[0];
            }
        }
    }

}
