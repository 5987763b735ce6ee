/*
 * Adapts a Silverlight file into a visual plugin shown in a WinForms SilverlightControl. The
 * control is created on the first call to ShowParented with a parent Control. It is wired to pass
 * automation-object requests and errors to the host when the host implements the Silverlight host
 * interface. Release or Dispose unwires and disposes it. ShowParented by handle and SetSize do
 * nothing, and Visible only stores a flag without touching the control.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using BranoMex.Hydra.Internal;
using ComTypes = System.Runtime.InteropServices.ComTypes;

using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;


namespace BranoMex.Hydra
{
	internal class SilverlightPluginWrapper : IHYCrossPlatformPlugin, IWinFormsVisualPlugin, ISilverlightVisualPlugin
	{
        #region Implementation
        /// <summary>
        /// Each wrapper takes a fresh id from PluginServices when it is constructed.
        /// </summary>
        private readonly int fInstanceNo = PluginServices.GetNextID();

        private SilverlightControl fControl;
        private string fFileName;
        private IHYCrossPlatformHost fHost;

        private bool fVisible;

        private void OnGetAutomationFactoryEvent(object sender, GetAutomationObjectEventArgs e)
        {
            // With a host lacking the Silverlight interface, AutomationObject is left as the event
            // args had it.
            if (fHost is IHYCrossPlatformSilverlightHost)
            {
                object automationObject = null;
                ((IHYCrossPlatformSilverlightHost)fHost).GetAutomationObject(e.ProgId, (GetAutomationObjectFlag)(int)e.Flags, out automationObject);
                e.AutomationObject = automationObject;
            }
        }

        private void OnNotifyErrorEvent(object sender, NotifyErrorEventArgs e)
        {
            if (fHost is IHYCrossPlatformSilverlightHost)
            {
                ((IHYCrossPlatformSilverlightHost)fHost).NotifyError(e.Error, e.Source, e.Line, e.Column);
            }
        }

        #endregion

		public SilverlightPluginWrapper(string FileName)
		{
			this.fFileName = FileName;
		}

		#region IHYCrossPlatformPlugin Members

		public void Release()
		{
		    if (fControl != null)
		    {
                // Detaches the control from its parent before disposing it, so the parent no
                // longer lists it.
                if (fControl.Parent != null)
                    fControl.Parent.Controls.Remove(fControl);

                // Unsubscribing keeps the disposed control from calling back into this wrapper;
                // because fControl is then null, a second Release does nothing.
                fControl.GetAutomationFactory -= OnGetAutomationFactoryEvent;
                fControl.OnNotifyError -= OnNotifyErrorEvent;

                fControl.Dispose();
                fControl = null;
            }
		}

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
            Release();
        }

        #endregion

		#region IHYCrossPlatformVisualPlugin Members

        public int GetDialogCode()
		{
			return 128;
		}

		public IntPtr GetHandle()
		{
		    // Zero before the first ShowParented(Control) call and after Release.
		    return fControl == null ? IntPtr.Zero : fControl.Handle;
		}

		public void ShowParented(Control aParent)
		{
		    if (fControl == null)
		    {
		        fControl = new SilverlightControl();
		        // Created hidden; ShowControl below makes it visible.
		        fControl.Visible = false;
		        fControl.GetAutomationFactory += OnGetAutomationFactoryEvent;
		        fControl.OnNotifyError += OnNotifyErrorEvent;

		        // The parent is set only when the control is created, so a later call with another
		        // parent keeps the first one.
		        fControl.Parent = aParent;
		        fControl.Dock = DockStyle.Fill;
		    }

		    // Runs on every call, including repeat calls on an existing control, and Source is
		    // assigned only after ShowControl.
		    fControl.ShowControl();
            fControl.Source = fFileName;
		}

        public void ShowParented(IntPtr aParentHandle)
		{
		}

		public void Show()
		{
		    // Show, Hide and SetFocus do nothing until the control has been created.
		    if (fControl != null)
		        fControl.Show();
		}

		public void SetSize(int aWidth, int aHeight)
		{
		}

        public void SetFocus()
        {
            if (fControl != null)
                fControl.Focus();
        }

		public bool SelectEntryControl(bool aForward)
		{
            return false;
		}

		public bool ProcessTabKey(bool aForward)
		{
			return false;
		}

		public void Hide()
		{
		    if (fControl != null)
		        fControl.Hide();
		}

		public bool HandleKeyboardAccelerator(ushort aChar)
		{
			return false;
		}

		public IHYCrossPlatformHost Host
		{
			get {return fHost;}
			set {fHost = value;}
		}

		public int InstanceID
		{
			get {return fInstanceNo;}
		}

        public bool Visible
        {
            get { return fVisible; }
            set { fVisible = value; }
        }

		#endregion
	}
}
