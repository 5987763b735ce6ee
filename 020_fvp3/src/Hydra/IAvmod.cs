/*
 * Guid-tagged interface pair for a conversion component and its host. Convert takes input and
 * output paths plus an ffmpeg options string and can be paused, resumed or cancelled. Progress
 * percentages and a completion error message are reported through IAvmodHost.
 */
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;

namespace fvp3.Hydra
{
    [Guid("3A0CFC62-16EC-451C-ADE2-3DB1D9EA691D")]
    public interface IAvmod : IHYCrossPlatformInterface
    {
        void SetHost([MarshalAs(UnmanagedType.Interface)] IAvmodHost avmodHost);
        bool SetLibPath(string libPath);
        int Convert(string inputPath, string outputPath, string ffmpegOptionsString);
        bool Pause();
        bool Resume();
        bool IsConverting();
        int CancelConversion();
        string GetLastError();
    }

    [Guid("AC00588B-0B72-4CCA-975A-955E877AE3D1")]
    public interface IAvmodHost : IHYCrossPlatformInterface
    {
        void OnConvertProgress(int percent);
        void OnConvertComplete(string errorMsg);
    }
}
