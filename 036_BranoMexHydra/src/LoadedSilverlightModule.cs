/*
 * Treats one Silverlight file as a module with exactly one plugin: the constructor registers a
 * single SilverlightPluginDescriptor and a SilverlightModuleController. CreateInstance ignores the
 * descriptor it receives and returns a new SilverlightPluginWrapper for the module's file each
 * time. Name is the file name without its extension.
 */
using BranoMex.Hydra.CrossPlatform;
using System.IO;

namespace BranoMex.Hydra
{
    public class LoadedSilverlightModule : LoadedModule
    {
        private readonly string fName;
        private string fFileName;
        private IHYCrossPlatformModuleController fModuleController;

        public LoadedSilverlightModule(string filename)
        {
            fFileName = filename;
            fName = Path.GetFileNameWithoutExtension(fFileName);

            fModuleController = new SilverlightModuleController();
            fPlugins.Add(new SilverlightPluginDescriptor(this));
        }

        public override IHYCrossPlatformPlugin CreateInstance(PluginDescriptor pluginDescriptor)
        {
            return new SilverlightPluginWrapper(fFileName);
        }

        public override IHYCrossPlatformModuleController ModuleController
        {
            get { return fModuleController; }
        }

        public override string Name
        {
            get { return fName; }
        }

        public override string FileName
        {
            get { return fFileName; }
        }
    }
}
