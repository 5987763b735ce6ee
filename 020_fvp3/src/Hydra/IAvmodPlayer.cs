/*
 * Guid-tagged interface pair for a player component and its host. Libraries are loaded from a
 * directory, and PlayFile renders into a given window handle and can start paused. Playback
 * supports pause, seek, stop, mute and volume. The host hears about open failures, a successful
 * open with its duration, position updates and the end of playback.
 */
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;

namespace fvp3.Hydra
{
    [Guid("08E9D245-9146-44B8-807A-4A500320A43B")]

    public interface IAvmodPlayer : IHYCrossPlatformInterface
    {
        void SetHost([MarshalAs(UnmanagedType.Interface)] IAvmodPlayerHost avmodPlayerHost);
        bool LoadAvLibs(string avLibDir);
        bool PlayFile(string AFilePath, IntPtr AScreenHandle, bool APaused);
        Int64 GetDuration();
        Int64 GetPosition();
        int GetPlayState();
        void Pause();
        void Resume();
        void Seek(Int64 position);
        void Stop();
        void SetMute(bool muted);
        void SetVolume(int volume);
    }

    [Guid("90329764-075B-4825-971D-469F6D1EDEAE")]
    public interface IAvmodPlayerHost : IHYCrossPlatformInterface
    {
        void OnOpenFailed(string error);
        void OnFileOpened(Int64 duration);
        void OnPosition(Int64 position);
        void OnPlayEnd();
    }
}
