/*
 * A minimal module controller for Java-hosted modules: it supplies no image lists, returning a
 * zero handle for both, and only stores the host assigned to it.
 */
using System;
using System.Runtime;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra.Host.Java
{
    internal class JavaModuleController : IHYCrossPlatformModuleController
    {
        private IHYCrossPlatformHost fHost;

        public IntPtr GetSmallImages()
        {
            return IntPtr.Zero;
        }

        public IntPtr GetLargeImages()
        {
            return IntPtr.Zero;
        }

        public IHYCrossPlatformHost Host
        {
            get { return fHost; }
            set { fHost = value; }
        }
    }
}
