/*
 * Event data holding the LoadedModule from a load, fixed at construction.
 */
using System;

namespace BranoMex.Hydra
{
	public class ModuleLoadedEventArgs : EventArgs
	{
		readonly LoadedModule module;

		public ModuleLoadedEventArgs(LoadedModule loadedModule)
		{
			this.module = loadedModule;
		}
		
		public LoadedModule Module
		{
			get { return module; }
		}
	}
}
