namespace BranoMex.Hydra
{
    /// <summary>A Delphi FireMonkey module: loaded like a native module, its plug-ins described as FireMonkey ones.</summary>
    public class LoadedFiremonkeyModule : LoadedUnmanagedModule
    {
        public LoadedFiremonkeyModule(string filename) : base(filename)
        {
            fPlugins = new PluginList();
            for (int i = 0; i < UnmanagedModule.PluginCount; i++)
            {
                fPlugins.Add(new FireMonkeyPluginDescriptor(this, UnmanagedModule[i]));
            }
        }
    }
}
