/*
 * Interface pair for the Hxmod component, which opens a file in text or non-text mode and finds
 * the next match forward or backward; its host receives state messages.
 */
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;

namespace fvp3.Hydra
{
    [Guid("73448BA5-D13A-49F9-AA3B-25471D8F2BAE")]
    public interface IHxmod : IHYCrossPlatformInterface
    {
        void SetHost([MarshalAs(UnmanagedType.Interface)] IHxmodHost hxmodHost);
        void OpenFile(string filePath, bool textMode);
        void FindNext(string searchString, bool searchBackward);
    }

    [Guid("E56DDFF9-615E-481A-A04D-CC178D2504F2")]
    public interface IHxmodHost : IHYCrossPlatformInterface
    {
        void OnStateUpdated(string msg);
    }
}
