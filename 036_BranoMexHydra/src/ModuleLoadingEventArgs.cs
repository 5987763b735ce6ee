/*
 * Event data naming a module being loaded and whether it is unmanaged. Both values are fixed at
 * construction, and the error event data derives from this class.
 */
using System;

namespace BranoMex.Hydra
{
	public class ModuleLoadingEventArgs : EventArgs
	{
		readonly string moduleName;
		readonly bool unmanaged;

		public ModuleLoadingEventArgs(string moduleName, bool isUnmanaged)
		{
			this.moduleName = moduleName;
			this.unmanaged = isUnmanaged;
		}
		
		public string ModuleName
		{
			get { return moduleName; }
		}
		
		public bool Unmanaged
		{
			get { return unmanaged; }
		}
	}
}
