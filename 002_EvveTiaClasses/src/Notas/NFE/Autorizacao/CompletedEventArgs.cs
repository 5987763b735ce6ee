/*
 * Wraps what an asynchronous authorization-batch call returns: the proxy's result array plus the
 * error, cancellation flag and user state kept by AsyncCompletedEventArgs.
 */
using System;
using System.ComponentModel;

namespace EvveTia.Classes.Notas.NFE.Autorizacao
{
    /// <summary>Result of the asynchronous SOAP call (the returned XML node).</summary>
    public class nfeAutorizacaoLoteCompletedEventArgs : AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal nfeAutorizacaoLoteCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public System.Xml.XmlNode Result
        {
            get
            {
                // Rethrows a stored error wrapped in TargetInvocationException, or throws
                // InvalidOperationException if the call was cancelled, before the array is read.
                RaiseExceptionIfNecessary();
                return (System.Xml.XmlNode)results[0];
            }
        }
    }

}
