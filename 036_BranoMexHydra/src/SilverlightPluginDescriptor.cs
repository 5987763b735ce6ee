/*
 * Describes a Silverlight module as a plugin with fixed answers. The name is the module's file
 * name without its extension, user data is empty, and attribute and type checks always fail. The
 * only interfaces it reports are the cross-platform plugin interface and the visual plugin
 * interface.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra
{
    public class SilverlightPluginDescriptor : PluginDescriptor
    {
        #region Implementation

        private string fName;

        #endregion

        #region Construction
        internal SilverlightPluginDescriptor(
            LoadedModule leadedModule)
            :
            base(leadedModule)
        {
            // A module file "Chart.xap" gives the name "Chart".
            fName = Path.GetFileNameWithoutExtension(leadedModule.FileName);
        }
        #endregion

        #region Public

        #region PluginDescriptor Members

        public override bool CheckPluginInterface(Type _interface)
        {
            Guid interfaceId = _interface.GUID;

            // Matching is by GUID alone, so any Type carrying either interface's GUID counts.
            return (interfaceId.Equals(typeof(IHYCrossPlatformPlugin).GUID) ||
                    interfaceId.Equals(typeof(IHYCrossPlatformVisualPlugin).GUID));
        }

        public override bool CheckPluginAttribute(Type attribute, bool inherited)
        {
            return false;
        }

        public override bool CheckPluginType(string type)
        {
            return false;
        }
        #endregion

        #region Public Properties

        public override string Name
        {
            get
            {
                return fName;
            }
        }

        public override string UserData
        {
            get
            {
                return "";
            }
        }
        #endregion
        #endregion
    }
}
