/*
 * Hosts an ActiveX control in Windows Forms through AxHost, which creates it from the class id
 * given to the base constructor. A .xap path reaches the control through the COM interface of its
 * underlying object, and ShowControl creates the control before making it visible.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace BranoMex.Hydra
{
    /// <summary>
    /// Error details together with the source location, line and column, where the error was
    /// reported.
    /// </summary>
    internal class NotifyErrorEventArgs : EventArgs
    {
        public NotifyErrorEventArgs(string error, string source, int line, int column)
        {
            Error = error; Source = source; Line = line; Column = column;
        }

        public string Error { get; }
        public string Source { get; }
        public int Line { get; }
        public int Column { get; }
    }

    /// <summary>Hosts the Silverlight ActiveX control (AgControl) in a Windows Forms control.</summary>
    internal class SilverlightControl : AxHost
    {
        public event EventHandler<GetAutomationObjectEventArgs> GetAutomationFactory;
        public event EventHandler<NotifyErrorEventArgs> OnNotifyError;

        public SilverlightControl() : base("dfeaf541-f3e1-4c24-acac-99c30715084a") { }

        /// <summary>The .xap the control plays.</summary>
        public string Source
        {
            set { ((IXcpControl)GetOcx()).set_Source(value); }
        }

        public void ShowControl()
        {
            // CreateControl forces the window handle to exist, and with it the hosted ActiveX
            // instance, before Show makes it visible.
            CreateControl();
            Show();
        }
    }

    internal interface IXcpObject { }

    [ComImport, Guid("00000118-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    internal interface IOleClientSite { }

    [ComImport, Guid("00000117-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    internal interface IOleInPlaceActiveObject { }
}
