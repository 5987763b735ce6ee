/*
 * Loading event data that also carries the exception that stopped the module from loading.
 */
using System;

namespace BranoMex.Hydra
{
	class ModuleLoadErrorEventArgs : ModuleLoadingEventArgs
	{
		readonly Exception error;

		public ModuleLoadErrorEventArgs(string moduleName, bool isUnmanaged, Exception ex)
			: base(moduleName, isUnmanaged)
		{
			this.error = ex;
		}
		
		public Exception Error
		{
			get { return error; }
		}
	}
}
