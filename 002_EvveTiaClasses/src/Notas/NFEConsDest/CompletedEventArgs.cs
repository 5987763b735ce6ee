/*
 * Holds the outcome of an asynchronous recipient invoice query, pairing the result array with the
 * error, cancellation and state kept by the base class.
 */
using System;
using System.ComponentModel;

namespace EvveTia.Classes.Notas.NFEConsDest
{
    /// <summary>Result of the asynchronous SOAP call (the returned XML node).</summary>
    public class nfeConsultaNFDestCompletedEventArgs : AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal nfeConsultaNFDestCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public System.Xml.XmlNode Result
        {
            get
            {
                // Reading Result after a failure or cancellation throws here rather than returning
                // a node.
                RaiseExceptionIfNecessary();
                return (System.Xml.XmlNode)results[0];
            }
        }
    }

}
