/*
 * Defines the completion arguments of two asynchronous calls, the interest-document distribution
 * and the invoice download; each keeps the proxy's result array and exposes its first element as
 * an XmlNode only after the base class has checked for an error or cancellation.
 */
using System;
using System.ComponentModel;

namespace EvveTia.Classes.Notas.NFE
{
    /// <summary>Result of the asynchronous SOAP call (the returned XML node).</summary>
    public class nfeDistDFeInteresseCompletedEventArgs : AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal nfeDistDFeInteresseCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public System.Xml.XmlNode Result
        {
            get
            {
                // Throws for an errored or cancelled call instead of reading the array.
                RaiseExceptionIfNecessary();
                return (System.Xml.XmlNode)results[0];
            }
        }
    }

    /// <summary>Result of the asynchronous SOAP call (the returned XML node).</summary>
    public class nfeDownloadNFCompletedEventArgs : AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal nfeDownloadNFCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public System.Xml.XmlNode Result
        {
            get
            {
                // Same guard as above: the array is touched only when the call succeeded.
                RaiseExceptionIfNecessary();
                return (System.Xml.XmlNode)results[0];
            }
        }
    }

}
