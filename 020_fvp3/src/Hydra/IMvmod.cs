/*
 * Points the Mvmod component at a directory and sets its thumbnail size in pixels.
 */
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;

namespace fvp3.Hydra
{
    [Guid("A1245A4F-65D7-471E-9FE1-FBF5B66F377F")]
    public interface IMvmod : IHYCrossPlatformInterface
    {
        void SetPath(string directoryPath);
        void SetThumbnailSize(int pixels);
    }
}
